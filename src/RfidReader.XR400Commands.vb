Option Strict On

Imports RenleTro
Imports System.Threading

Partial Public Class RfidReader

#Region "XR400 Proprietary Commands"

#Region "Fields"
    Private Const XR400ErrorMsgNotConnected As String = "The reader is not connected."
    Private Const MtdErrTimeOut As String = "The reader did not answer in time."
    ' A command block: command, block length, then the command's two arguments.
    Private Const eCmndBlkCmndIdx As Integer = 0
    Private Const eCmndBlkLength As Integer = 1
    Private Const coGetParameterBlockAntennaID As Integer = 2
    Private Const coOutputPinsIdx As Integer = 2
    Private Const coOutputPinLevelsIdx As Integer = 3
    ' A reply's Quality has the error flag in bit 7; its payload is the length, type and Quality
    ' bytes, then the reply's data.
    Private Const eRspnsStatusIdx As Integer = 7
    Private Const rvStsPass As Byte = 1
    Private Const rvResponseErrorIdx As Integer = 3
    Private Const rvGetParameterBlockPowerLevelIdx As Integer = 3
    Private Const rvGetParameterBlockEnvironmentIdx As Integer = 4
    Private Const rvGetParameterBlockTagProtocolIdx As Integer = 5
    Private Const rvGetParameterBlockWritePowerLevelIdx As Integer = 6
#End Region

#Region "Get XR400 Parameter Block"
#Region "Defaults"
    ''' <summary>
    ''' Used as the WaitOne timeout, in milliseconds, the same as the I/O commands'.
    ''' </summary>
    Private Const GetParameterBlockDfltDivideTime As Integer = 2000
#End Region

#Region "Enumerations"

    'Command Options
    Public Enum coParameterBlock As Byte
        Default_Commands = 2
        Set_Register = 5
        Get_Parameter_Block = 8
    End Enum
#End Region

#Region "Fields"

#End Region

#Region "Method"
    ''' <summary>
    ''' Fills the ByRef outputs only when a reply without the error status arrives. On a failed
    ''' send, a timeout or an error reply they keep the caller's values and the result stays
    ''' cSuccess.
    ''' </summary>
    Public Function GetParameterBlock(ByVal Antenna As Antenna, ByRef PowerLevel As Integer, ByRef Environment As Integer, ByRef TagProtocol As Integer, ByRef WritePower As Integer) As Boolean
        Dim Parameters As Boolean = cSuccess
        Dim lResponse As Packet, lCommandBlock(3) As Byte

        If Not IsConnected Then Throw New Exception(XR400ErrorMsgNotConnected)
        lCommandBlock(eCmndBlkCmndIdx) = coParameterBlock.Get_Parameter_Block
        ' The length byte counts the whole four-byte block, including itself and the command byte.
        lCommandBlock(eCmndBlkLength) = CByte(lCommandBlock.Length)
        lCommandBlock(coGetParameterBlockAntennaID) = CByte(Antenna)

        ' Resetting the event and clearing the queue first keeps a stale reply from an earlier
        ' exchange from being taken as this one.
        _parameterBlockSignal.Reset()
        _parameterBlockQueue.Clear()

        ' This flag is true only while the exchange is in flight. It is cleared after the send on
        ' every path.
        _awaitingParameterBlock = cTrue
        If SendCommand(lCommandBlock) Then
            If _parameterBlockSignal.WaitOne(GetParameterBlockDfltDivideTime, cFalse) Then
                lResponse = _parameterBlockQueue.Dequeue
                ' The status bit is found by shifting Quality right by eRspnsStatusIdx and masking
                ' with rvStsPass. When it is set, the payload holds an error code, not data.
                If (CByte(lResponse.Quality >> eRspnsStatusIdx) And rvStsPass) = rvStsPass Then
                    _lastError = lResponse.Payload(rvResponseErrorIdx)
                Else
                    PowerLevel = lResponse.Payload(rvGetParameterBlockPowerLevelIdx)
                    Environment = lResponse.Payload(rvGetParameterBlockEnvironmentIdx)
                    TagProtocol = lResponse.Payload(rvGetParameterBlockTagProtocolIdx)
                    WritePower = lResponse.Payload(rvGetParameterBlockWritePowerLevelIdx)
                    Parameters = cFail
                End If
            Else
                ' A timeout is traced, but a failed send returns without any trace.
                Call Trace.WriteLine(MtdErrTimeOut)
            End If
        End If
        _awaitingParameterBlock = cFalse
        Return Parameters
    End Function
#End Region

#End Region

#Region "GetAntennaStatus"
#Region "Defaults"
    ''' <summary>
    ''' Milliseconds to wait for the antenna status reply.
    ''' </summary>
    Private Const GetAntennaStatusDfltTimeOut As Integer = 100
#End Region

#Region "Fields"
#End Region  '(Fields)

#Region "Method"
    ''' <summary>
    ''' Both arrays are replaced before the send, so after a timeout or error reply they are all
    ''' False. Antennas 1 to 8 are at indexes 0 to 7.
    ''' </summary>
    Public Function GetAntennaStatus(ByRef AntStatus As Boolean(), ByRef AntComb As Boolean()) As Boolean
        Dim Antstatuss As Boolean = cSuccess
        Dim lResponse As Packet, lCommandBlock(3) As Byte
        If Not IsConnected Then Throw New Exception(XR400ErrorMsgNotConnected)
        ' No antenna byte is set here, so the unset block bytes stay zero.
        lCommandBlock(eCmndBlkCmndIdx) = coParameterBlock.Default_Commands  'Default Commands = L0 Spec & L2 Spec Page 16
        lCommandBlock(eCmndBlkLength) = CByte(lCommandBlock.Length)

        AntComb = New Boolean(8) {}
        AntStatus = New Boolean(8) {}

        _antennaStatusSignal.Reset()
        _antennaStatusQueue.Clear()

        _awaitingAntennaStatus = cTrue
        If SendCommand(lCommandBlock) Then
            If _antennaStatusSignal.WaitOne(GetAntennaStatusDfltTimeOut, cFalse) Then
                lResponse = _antennaStatusQueue.Dequeue
                If (CByte(lResponse.Quality >> eRspnsStatusIdx) And rvStsPass) = rvStsPass Then
                    'The Response Code will have a Status of "Pass" if the Command was sent to the Reader
                    'with no Errors.  The Non-error Result comes in with a Calendar Count and no Status.
                    'This coding checks if the last command had an error and sets the _lastError if it did.
                    _lastError = lResponse.Payload(rvResponseErrorIdx)
                Else
                    'If there were no errors, pass back the reply
                    AntComb(1) = (CByte(lResponse.Payload(2)) And 1) = 1
                    ' The low nibble gives the odd antennas and the high nibble the even ones. For
                    ' example, 0x21 sets antennas 1 and 4.
                    AntComb(2) = (CByte(lResponse.Payload(2) >> 4) And 1) = 1
                    AntComb(3) = (CByte(lResponse.Payload(2)) And 2) = 2
                    AntComb(4) = (CByte(lResponse.Payload(2) >> 4) And 2) = 2
                    AntComb(5) = (CByte(lResponse.Payload(2)) And 4) = 4
                    AntComb(6) = (CByte(lResponse.Payload(2) >> 4) And 4) = 4
                    AntComb(7) = (CByte(lResponse.Payload(2)) And 8) = 8
                    AntComb(8) = (CByte(lResponse.Payload(2) >> 4) And 8) = 8

                    ' Payload(3) uses the same nibble layout as Payload(2).
                    AntStatus(1) = (CByte(lResponse.Payload(3)) And 1) = 1
                    AntStatus(2) = (CByte(lResponse.Payload(3) >> 4) And 1) = 1
                    AntStatus(3) = (CByte(lResponse.Payload(3)) And 2) = 2
                    AntStatus(4) = (CByte(lResponse.Payload(3) >> 4) And 2) = 2
                    AntStatus(5) = (CByte(lResponse.Payload(3)) And 4) = 4
                    AntStatus(6) = (CByte(lResponse.Payload(3) >> 4) And 4) = 4
                    AntStatus(7) = (CByte(lResponse.Payload(3)) And 8) = 8
                    AntStatus(8) = (CByte(lResponse.Payload(3) >> 4) And 8) = 8
                    ' Callers index antenna 1 at 0.
                    AntStatus = AntStatus.Skip(1).ToArray()
                    AntComb = AntComb.Skip(1).ToArray()

                    Antstatuss = cFail
                End If
            Else
                Call Trace.WriteLine(MtdErrTimeOut)
            End If
        End If
        _awaitingAntennaStatus = cFalse
        Return Antstatuss
    End Function
#End Region  '(Method)

#End Region  '(GetAntennaStatus)


#Region "Get Digital Inputs/Outputs"

#Region "Defaults"
    ''' <summary>
    ''' Milliseconds. setOutput uses the same timeout.
    ''' </summary>
    Private Const GetIODefaultPollTime As Integer = 2000
#End Region

#Region "Fields"
#End Region  '(Fields)


#Region "Method"
    ''' <summary>
    ''' InputPins and OutputPins are the raw pin bytes from Payload(2) and Payload(3), and they are
    ''' only written on a non-error reply.
    ''' </summary>
    Public Function getIO(ByRef InputPins As Byte, ByRef OutputPins As Byte) As Boolean
        Dim lCommandBlock(3) As Byte
        Dim lResponse As Packet
        getIO = cSuccess

        If Not IsConnected Then Throw New Exception(XR400ErrorMsgNotConnected)
        ' Only the command and length bytes are set, so the antenna byte stays zero.
        lCommandBlock(eCmndBlkCmndIdx) = coParameterBlock.Get_Parameter_Block 'Get Parameter Block = L0 Spec Page 6 & L2 Spec Page 18
        lCommandBlock(eCmndBlkLength) = CByte(lCommandBlock.Length)

        _getIoSignal.Reset()
        _getIoQueue.Clear()

        'Poll the Reader for Status
        _awaitingGetIo = cTrue

        'Send the Command
        If SendCommand(lCommandBlock) Then
            If _getIoSignal.WaitOne(GetIODefaultPollTime, cFalse) Then
                'dequeues the last responseid which is child to "me._getIoQueue"
                lResponse = _getIoQueue.Dequeue
                If (CByte(lResponse.Quality >> eRspnsStatusIdx) And rvStsPass) = rvStsPass Then
                    'The Response Code will have a Status of "Pass" if the Command was sent to the Reader
                    'with no Errors.  The Non-error Result comes in with a Calendar Count and no Status.
                    'This coding checks if the last command had an error and sets the _lastError if it did.
                    _lastError = lResponse.Payload(rvResponseErrorIdx)
                Else
                    'If there were no errors, pass back the reply
                    InputPins = CByte(lResponse.Payload(2))
                    OutputPins = CByte(lResponse.Payload(3))
                    getIO = cFail
                End If
            Else
                Call Trace.WriteLine(MtdErrTimeOut)
            End If
        End If
        _awaitingGetIo = cFalse
    End Function
#End Region

#End Region

#Region "Set Digital Output Values"

#Region "Fields"
#End Region  '(Fields)

#Region "Method"
    Public Function setOutput(ByVal OutputPins As Byte, ByVal OutputPinLevels As Byte) As Boolean
        Dim lCommandBlock(3) As Byte
        Dim lResponse As Packet
        setOutput = cSuccess

        If Not IsConnected Then Throw New Exception(XR400ErrorMsgNotConnected)
        lCommandBlock(eCmndBlkCmndIdx) = coParameterBlock.Set_Register  'Set Parameter Block = L0 Spec Page 6 & L2 Spec Page 18
        lCommandBlock(eCmndBlkLength) = CByte(lCommandBlock.Length)
        lCommandBlock(coOutputPinsIdx) = OutputPins
        lCommandBlock(coOutputPinLevelsIdx) = OutputPinLevels

        ' The event and queue are cleared before sending, so a late reply to an earlier command
        ' cannot be taken as this one's.
        _replyReceived.Reset()
        _replyQueue.Clear()

        'Poll the Reader for Status
        _awaitingSetOutput = cTrue

        'Send the Command
        If SendCommand(lCommandBlock) Then
            If _replyReceived.WaitOne(GetIODefaultPollTime, cFalse) Then
                'dequeues the last responseid which is child to "me._replyQueue"
                lResponse = _replyQueue.Dequeue
                If (CByte(lResponse.Quality >> eRspnsStatusIdx) And rvStsPass) = rvStsPass Then
                    'The Response Code will have a Status of "Pass" if the Command was sent to the Reader
                    'with no Errors.  The Non-error Result comes in with a Calendar Count and no Status.
                    'This coding checks if the last command had an error and sets the _lastError if it did.
                    _lastError = lResponse.Payload(rvResponseErrorIdx)
                Else
                    'If there were no errors, return success
                    setOutput = cFail
                End If
            Else
                Call Trace.WriteLine(MtdErrTimeOut)
            End If
        End If
        _awaitingSetOutput = cFalse
    End Function
#End Region

#End Region

#End Region

End Class
