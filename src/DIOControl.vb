Option Explicit On
Option Strict On

Imports System.Threading
Imports System.Net
Imports Holders

Public Class DIOControl

#Region " Constants "
    Private Const COP_True As Boolean = True
    Private Const COP_False As Boolean = False
    ' Sixteen inputs (bits 0-15) and eight outputs (bits 0-7).
    Private Const COP_MinInput As Integer = 0
    Private Const COP_MaxInput As Integer = 15
    Private Const COP_MinOutput As Integer = 0
    Private Const COP_MaxOutput As Integer = 7
    Private Const COP_OneBit As Integer = 1
    Private Const COP_BitNumMask16 As Integer = &HF
    Private Const COP_BitNumMask8 As Integer = &H7
    Private Const COP_DefaultInputs As UInt16 = 0
    Private Const COP_DefaultOutputs As Byte = 0
    ' The run's two inputs (allow skip, auto advance) and the outputs' off value.
    Public Const INPUT_PORT0 As UInt16 = 1
    Public Const INPUT_PORT1 As UInt16 = 2
    Public Const SWITCH_OFF As Byte = 0
#End Region
#Region " Class variables "
    ''' <summary>
    ''' Lock object to make class thread safe
    ''' </summary>
    Dim m_Lock As New Object
    ''' <summary>
    ''' Thread used to scan input module
    ''' </summary>
    Dim m_ScanThread As Thread
    ''' <summary>
    ''' Mutex flag - indicates that the scan thread is running
    ''' </summary>
    Dim m_Running As Boolean = COP_False
    ''' <summary>
    ''' Mutex flag - Cancel flag, set by the thread stop function, 
    ''' checked to determine if the thread should quit.
    ''' </summary>
    Dim m_CancelFlag As Boolean = COP_False
    ''' <summary>
    ''' Link to the I/O base service
    ''' </summary>
    Dim m_Device As HEIDevice = Nothing
    ''' <summary>
    ''' Holds the IP address to be used when m_Device is not initialized to the
    ''' physical device
    ''' </summary>
    Dim m_IPAddress As IPAddress = Nothing
    ''' <summary>
    ''' Indicates that the link to the I/O base is OK
    ''' </summary>
    Dim m_StatusOK As Boolean = COP_True
    ''' <summary>
    ''' Holds a cached read of all modules
    ''' </summary>
    Dim m_AllIOData() As HEISlotIOData
    ''' <summary>
    ''' Holds the current input values which have been debounced over time
    ''' </summary>
    Dim m_Inputs As UInt16 = 0
    ''' <summary>
    ''' Holds the current output values read back from the I/O base
    ''' </summary>
    Dim m_Outputs As Byte = 0
    ''' <summary>
    ''' Holds the requested output values which are to be written to the I/O base
    ''' </summary>
    Dim m_OutNew As Byte = 0
    ''' <summary>
    ''' Number of scans that a bit must be steady to be considered a good 
    ''' input
    ''' </summary>
    Const NumScans As Integer = 5
    ''' <summary>
    ''' Mask used to identify the bits that are steady
    ''' </summary>
    Dim m_StableMask As UInt16 = 0
#End Region

#Region " Class Events "
    Public Delegate Sub ConnectionStateChangeDelegate(ByVal Sender As DIOControl, ByVal NewConnectionState As Boolean)
    Public Delegate Sub InputsChangedDelegate(ByVal Sender As DIOControl, ByVal ChangedInputs As UInt16, ByVal InputValue As UInt16)
    Public Delegate Sub OutputsChangedDelegate(ByVal sender As DIOControl, ByVal ChangedOutputs As Byte, ByVal OutputValue As Byte)

    Public Event ConnectionStateChanged As ConnectionStateChangeDelegate
    Public Event InputsChanged As InputsChangedDelegate
    Public Event OutputsChanged As OutputsChangedDelegate
#End Region

#Region " Class Methods "
    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return m_Running
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' m_StatusOK starts True, so this reports connected as soon as Start runs, before the
            ' first read. ConnectionStateChanged first fires only when a read or write fails.
            Return m_Running And m_StatusOK
        End Get
    End Property

    ''' <summary>
    ''' Provides access to the current values of the input bits
    ''' </summary>
    Public ReadOnly Property Inputs() As UInt16
        Get
            SyncLock m_Lock
                Return m_Inputs
            End SyncLock
        End Get
    End Property
    ''' <summary>
    ''' Provides access to the current state of the specified input bit
    ''' </summary>
    ''' <param name="BitNum">Index of bit to check</param>
    ''' <returns>True - input is on, False - input is off</returns>
    Default Public ReadOnly Property InputState(ByVal BitNum As Integer) As Boolean
        Get
            ' Bit numbers outside the range read as off rather than raising an error.
            If BitNum < COP_MinInput Or COP_MaxInput < BitNum Then
                Return COP_False
            End If
            Dim BitMask As UInt16 = CType(COP_OneBit << (BitNum And COP_BitNumMask16), UInt16)
            SyncLock m_Lock
                ' The double comparison yields True exactly when the bit is set.
                Return ((m_Inputs And BitMask) = 0) = COP_False
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property Outputs() As Byte
        Get
            SyncLock m_Lock
                Return m_Outputs
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property OutputState(ByVal BitNum As Integer) As Boolean
        Get
            If BitNum < COP_MinOutput Or COP_MaxOutput < BitNum Then
                Return COP_False
            End If
            Dim BitMask As Byte = CType(COP_OneBit << (BitNum And COP_BitNumMask8), Byte)
            SyncLock m_Lock
                Return ((m_Outputs And BitMask) = 0) = COP_False
            End SyncLock
        End Get
    End Property

    Public Sub Start()
        SyncLock m_Lock
            If m_Running = COP_True Then
                Exit Sub
            End If
            m_ScanThread = New Thread(AddressOf THREAD_ScanInputs)
            m_ScanThread.Name = ""
            m_ScanThread.Start()
            m_Running = COP_True
        End SyncLock
    End Sub

    Public Sub [Stop]()
        SyncLock (m_Lock)
            If (m_Running = COP_False) Then
                Exit Sub
            End If
            ' Stop does not wait. The thread clears m_Running and m_CancelFlag only when it leaves
            ' its loop, up to one scan later. Until then IsRunning stays True and Start returns
            ' without starting a thread.
            m_CancelFlag = COP_True
        End SyncLock
    End Sub

    Public Sub SetIPAddress(ByVal IPAdrsStr As String)
        Try
            ' A string that does not parse is ignored, leaving the previous address and device in
            ' place.
            SetIPAddress(IPAddress.Parse(IPAdrsStr))
        Catch ex As Exception
            'Ignore
        End Try
    End Sub

    Public Sub SetIPAddress(ByVal IPAdrs As IPAddress)
        SyncLock m_Lock
            ' The old device is closed so that the next scan creates a new HEIDevice for the new
            ' address.
            If Not (m_Device Is Nothing) Then
                m_Device.Close()
                m_Device = Nothing
            End If
            m_IPAddress = IPAdrs
        End SyncLock
    End Sub

    Public Sub SetDevice(ByVal Device As HEIDevice)
        SyncLock m_Lock
            ' If the device given here is not connected, the next scan connects it.
            m_Device = Device
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sets all bits in the output
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <remarks></remarks>
    Public Sub SetAllOutputs(ByVal Data As Byte)
        SyncLock m_Lock
            ' The request is only stored here. The scan thread writes it on its next pass, so
            ' Outputs shows it only after the device reads it back.
            m_OutNew = Data
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sets some bits in the output
    ''' </summary>
    ''' <param name="Data">Bits containing what is to be applied</param>
    ''' <param name="Mask">Bits containing locations of what is written</param>
    ''' <remarks></remarks>
    Overloads Sub SetOutputsWithMask(ByVal Data As Byte, ByVal Mask As Byte)
        SyncLock m_Lock
            ' Clear selected bits
            m_OutNew = CType(m_OutNew And Not Mask, Byte)
            ' Set proper data in cleared bits
            m_OutNew = CType(m_OutNew Or Data, Byte)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sets the selected bit to the specified state
    ''' </summary>
    ''' <param name="BitNum"></param>
    ''' <param name="State"></param>
    ''' <remarks></remarks>
    Public Sub SetOutputState(ByVal BitNum As Integer, ByVal State As Boolean)
        ' Bit numbers outside the range are ignored without error.
        If BitNum < COP_MinOutput Or COP_MaxOutput < BitNum Then
            Exit Sub
        End If
        Dim BitMask As Byte = CType(COP_OneBit << (BitNum And COP_BitNumMask8), Byte)

        SyncLock m_Lock
            If State Then
                m_OutNew = CType(m_OutNew Or BitMask, Byte)
            Else
                m_OutNew = CType(m_OutNew And Not BitMask, Byte)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Provides access to a function that will retrieve from the network all
    ''' devices that are known in the network
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDeviceList() As List(Of HEIDevice)
        Return HeiProtocol.FindDevices()
    End Function

    ''' <summary>
    ''' Implements a filter which keeps the stable bits steady over the
    ''' last scans
    ''' </summary>
    ''' <param name="InNew">New input to be considered</param>
    ''' <returns>Modified InNew </returns>
    Overloads Private Function AtoD(ByVal InNew As UInt16) As UInt16
        ' Buffer used to keep the last N values that were read from the inputs
        Static Buffer() As UInt16 = New UInt16(NumScans - 1) {}
        ' Index for next empty slot in the buffer
        Static BufferIdx As Integer = 0

        ' For each new scan - add the value to the output buffer
        Buffer(BufferIdx) = InNew
        ' The index wraps, so the sixth scan overwrites the oldest entry.
        BufferIdx = (BufferIdx + 1) Mod Buffer.Length

        ' Find all stable bits that have been set in every element
        ' in the buffer
        Dim Mask As UInt16 = m_StableMask
        ' Starting from m_StableMask limits the AND to stable bits. The Static buffer starts
        ' zeroed and persists per instance, so stable bits read off until five scans have been
        ' taken.
        For Idx As Integer = 0 To Buffer.Length - 1
            Mask = CType(Mask And Buffer(Idx), UInt16)
        Next
        ' Only bits in m_StableMask are filtered; every other bit of InNew passes straight
        ' through. A stable bit reads on only when it was set in all NumScans buffered reads, and
        ' reads off on the first read where it is clear. With NumScans = 5 and a 25 ms sleep per
        ' scan, turning on takes at least five scans, about 125 ms plus I/O time.
        Return CType((InNew And Not m_StableMask) Or Mask, UInt16)
    End Function

    ''' <summary>
    ''' Function that implements a thread to scan for input changes
    ''' </summary>
    Private Sub THREAD_ScanInputs()
        Dim LocalCopyOfConnectionState As Boolean
        Dim LocalCopyOfInputs As UInt16
        Dim LocalCopyOfOutputs As Byte
        Try
            While m_CancelFlag = COP_False
                Thread.Sleep(25)
                ' These reads take no lock because only this thread writes m_StatusOK, m_Inputs
                ' and m_Outputs. The comparisons below therefore see exactly this scan's changes.
                LocalCopyOfConnectionState = m_StatusOK
                LocalCopyOfInputs = m_Inputs
                LocalCopyOfOutputs = m_Outputs
                ' Read the current state of the I/O base
                SyncLock m_Lock
                    ' The raw read lands in m_Inputs and is filtered on the next line while m_Lock
                    ' is still held, so readers of Inputs never see the unfiltered value. On a
                    ' failed read the ByRef arguments leave m_Inputs and m_Outputs at
                    ' COP_DefaultInputs and COP_DefaultOutputs, and the filter buffer is not
                    ' updated.
                    If GET_ReadInputsAndOutputs(m_Inputs, m_Outputs) Then
                        m_Inputs = AtoD(m_Inputs)
                        ' A write is attempted only when the read-back differs from the request,
                        ' and again on every scan until the device reports the requested value.
                        If (m_OutNew <> m_Outputs) Then
                            If (SET_WriteOutputs(m_OutNew, m_Inputs, m_Outputs)) Then
                                m_StatusOK = COP_True
                            Else
                                m_StatusOK = COP_False
                            End If
                        Else
                            m_StatusOK = COP_True
                        End If
                    Else
                        m_StatusOK = COP_False
                    End If
                End SyncLock
                ' Events are raised on the scan thread after m_Lock is released. Handlers that
                ' touch Windows Forms controls must marshal to the UI thread. Holding the lock
                ' here would block a handler that waits on a thread calling Inputs or the output
                ' setters.
                If (m_StatusOK <> LocalCopyOfConnectionState) Then
                    FireConnectionStateChanged(m_StatusOK)
                End If
                If m_Inputs <> LocalCopyOfInputs Then
                    FireInputsChanged(LocalCopyOfInputs, m_Inputs)
                End If
                If m_Outputs <> LocalCopyOfOutputs Then
                    FireOutputsChanged(LocalCopyOfOutputs, m_Outputs)
                End If
            End While
            m_Running = COP_False
            m_CancelFlag = COP_False
        Catch ex As Exception
            AppStartup.WriteLogEntry("" & ex.Message, New Object() {})
            m_Running = COP_False
            m_CancelFlag = COP_False
        End Try
    End Sub
#End Region

#Region " Private method to generate events "
    ''' <summary>
    ''' Generates event that indicates that the connection to the board has
    ''' been sucessfull or gone to failed state
    ''' </summary>
    ''' <param name="NewState">True - Connection good, False - Connection lost</param>
    ''' <remarks></remarks>
    Private Sub FireConnectionStateChanged(ByVal NewState As Boolean)
        RaiseEvent ConnectionStateChanged(Me, NewState)
    End Sub
    ''' <summary>
    ''' Fires event indicating that the input change state of one or more of the inputs
    ''' </summary>
    ''' <param name="OldInputs">Value of the inputs before the change</param>
    ''' <param name="NewInputs">Value of the inputs after the change</param>
    ''' <remarks></remarks>
    Private Sub FireInputsChanged(ByVal OldInputs As UInt16, ByVal NewInputs As UInt16)
        ' For example, OldInputs &H0005 and NewInputs &H0004 give ChangedBits &H0001 and
        ' InputValue &H0004.
        Dim ChangedBits As UInt16 = CType(OldInputs Xor NewInputs, UInt16)
        RaiseEvent InputsChanged(Me, ChangedBits, NewInputs)
    End Sub
    ''' <summary>
    ''' Fires event indicating that the output change state of one or more of the outputs
    ''' </summary>
    ''' <param name="OldOutputs">Value of the outputs before the change</param>
    ''' <param name="NewOutputs">Value of the outputs after the change</param>
    ''' <remarks></remarks>
    Private Sub FireOutputsChanged(ByVal OldOutputs As Byte, ByVal NewOutputs As Byte)
        Dim ChangedBits As Byte = CType(OldOutputs Xor NewOutputs, Byte)
        RaiseEvent OutputsChanged(Me, ChangedBits, NewOutputs)
    End Sub
#End Region

#Region " Methods that encapsulate data transfer to base unit "
    ''' <summary>
    ''' Encapsulates access to read the inputs from the Base card
    ''' </summary>
    ''' <param name="InputValue">Hold the value obtained from the I/O base</param>
    ''' <param name="OutputValue">Hold the output value obtained from the I/O base</param>
    ''' <returns>True - Successful read, False - error has occurred</returns>
    ''' <remarks></remarks>
    Private Function GET_ReadInputsAndOutputs(ByRef InputValue As UInt16, ByRef OutputValue As Byte) As Boolean
        InputValue = COP_DefaultInputs
        OutputValue = COP_DefaultOutputs
        If Not ENSURE_HEIDeviceIsSet() Then
            Return COP_False
        End If
        Try
            ' Force a read of all AtoD's in all modules
            m_AllIOData = m_Device.ReadIO()
            Return GET_LookForInputAndOutput(m_AllIOData, InputValue, OutputValue)
        Catch ex As Exception
            Return COP_False
        End Try
    End Function

    ''' <summary>
    ''' Encapsulates access to a write the desired output and then to read the 
    ''' all the inputs.
    ''' </summary>
    ''' <param name="NewOutput">Output value to be written</param>
    ''' <param name="InputValue">Value of inputs after processing</param>
    ''' <param name="OutputValue">Value of outputs after processing</param>
    ''' <returns>True - Successful read, False - error has occurred</returns>
    ''' <remarks></remarks>
    Private Function SET_WriteOutputs(ByVal NewOutput As Byte, ByRef InputValue As UInt16, ByRef OutputValue As Byte) As Boolean
        InputValue = COP_DefaultInputs
        OutputValue = COP_DefaultOutputs
        If Not ENSURE_HEIDeviceIsSet() Then
            Return COP_False
        End If

        ' If there is no valid set of data from previous call to the Inputoutput base return
        ' error
        If m_AllIOData Is Nothing Then
            Return COP_False
        End If

        ' Load the requested value into the data block returned on the last call
        Call SET_FindFirstOutputInData(m_AllIOData, NewOutput)

        Try
            ' Write the modified data block back into the I/O base - replacing 
            ' what was returned from our last call
            Dim ModuleIOData() As HEISlotIOData = m_Device.WriteIO(m_AllIOData)

            ' Force a read of all AtoD's in all modules
            If GET_LookForInputAndOutput(m_Device.ReadIO(), InputValue, OutputValue) Then
                ' Success is judged by the read-back taken after the write.
                Return COP_True
            Else
                Return COP_False
            End If
        Catch ex As Exception
            Return COP_False
        End Try
    End Function

    ''' <summary>
    ''' Encapsulates logic that deals with the I/O base being directly connected - no 
    ''' switch in-line
    ''' </summary>
    ''' <param name="SlotData">Holds a list for the I/O base cards which need to be searched for Digital I/O cards</param>
    ''' <param name="OutputValue">Value that will be written into the first Digital card in the list</param>
    ''' <returns>True - if an output was found</returns>
    ''' <remarks>
    ''' When the first available output is found the value passed is written into it and 
    ''' the function returns True.  Once this function returns true the caller should 
    ''' not allow the data in SlotData to be changed as the actual
    ''' data written into the board is chached in the object that this parameter references.
    ''' </remarks>
    Private Function SET_FindFirstOutputInData(ByVal SlotData() As HEISlotIOData, ByVal OutputValue As Byte) As Boolean
        Dim FoundOutput As Boolean = COP_False
        If SlotData Is Nothing Then
            Return FoundOutput
        End If
        Try
            For Each Slot As HEISlotIOData In SlotData
                If Slot Is Nothing Then
                    Continue For
                End If
                If Slot.IsOutput And Not FoundOutput Then
                    ' Output slots with empty IOData are skipped so the next output slot receives
                    ' the value. Only the first byte of the slot is written.
                    Dim DataLength As Integer = Slot.IOData.Length
                    If DataLength = 0 Then
                        Continue For
                    End If
                    ' Set output
                    Slot.IOData(0) = OutputValue
                    FoundOutput = COP_True
                End If
                If (FoundOutput) Then
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        Return FoundOutput
    End Function

    ''' <summary>
    ''' Encapsulates a generic way of extracting current input and output data from the I/O base holding data
    ''' </summary>
    ''' <param name="SlotData">Data structure holding data obtained from the I/O base</param>
    ''' <param name="InputValue">Holds the value of the input - gathered from the first available input</param>
    ''' <param name="OutputValue">Holds the value of the output - gathered from the first available output</param>
    ''' <returns>True - if at lease one input card and one output card was found, False - ether no input or no output card was found</returns>
    ''' <remarks>
    ''' If this function is called with data obtained with a write data then the 
    ''' information returned will be the current input and output state.  If the last action was
    ''' only a read then the data returned will only be the current input state.  
    ''' </remarks>
    Private Function GET_LookForInputAndOutput(ByVal SlotData() As HEISlotIOData, ByRef InputValue As UInt16, ByRef OutputValue As Byte) As Boolean
        Dim FoundInput As Boolean = COP_False
        Dim FoundOutput As Boolean = COP_False

        InputValue = COP_DefaultInputs
        OutputValue = COP_DefaultOutputs
        If SlotData Is Nothing Then
            Return FoundInput And FoundOutput
        End If

        Try
            ' Find the first input and output
            For Each Slot As HEISlotIOData In SlotData
                ' For those items that are I/O cards - save the data aside
                If Slot Is Nothing Then
                    Continue For
                End If

                ' Find the first Input card - get data from it
                If Slot.IsInput And Not FoundInput Then
                    ' Only the first input slot with data is used; a slot with empty IOData is
                    ' skipped and the next input slot is tried. A slot that is both input and
                    ' output can satisfy both searches.
                    Select Case Slot.IOData.Length
                        Case 0
                        Case 1
                            InputValue = Slot.IOData(0)
                            FoundInput = COP_True
                        Case Else
                            ' BitConverter uses machine byte order, which is little-endian on
                            ' Windows, so IOData {&H01, &H80} gives &H8001. Bytes past the second
                            ' are ignored.
                            InputValue = BitConverter.ToUInt16(Slot.IOData, 0)
                            FoundInput = COP_True
                    End Select
                End If

                ' Now also look for an output card
                If Slot.IsOutput And Not FoundOutput Then
                    Select Case Slot.IOData.Length
                        Case 0
                        Case 1
                            OutputValue = Slot.IOData(0)
                            FoundOutput = COP_True
                        Case Else
                            OutputValue = Slot.IOData(0)
                            FoundOutput = COP_True
                    End Select
                End If

                If (FoundInput And FoundOutput) Then
                    Exit For
                End If
            Next
        Catch ex As Exception
            AppStartup.WriteLogEntry("" & ex.Message, New Object() {})
        End Try
        ' The result is False unless both an input slot and an output slot were found, and the
        ' scan loop then treats the unit as disconnected. After an exception, whatever values were
        ' found so far are still returned.
        Return FoundInput And FoundOutput
    End Function
#End Region

#Region " Methods that encapsulate device reset "
    Private Function ENSURE_HEIDeviceIsSet() As Boolean
        ' This is called from the scan thread while it already holds m_Lock; SyncLock is reentrant
        ' on the same thread.
        SyncLock m_Lock
            If m_Device Is Nothing Then
                If m_IPAddress Is Nothing Then
                    Return COP_False
                End If
                ' The device is created lazily from the last address given to SetIPAddress. With
                ' neither a device nor an address, every scan fails and the status goes False.
                m_Device = New HEIDevice(m_IPAddress)
            End If
            If Not m_Device.IsConnected Then
                ' Connect's result is not needed because IsConnected is checked below.
                m_Device.Connect()
            End If
            Return m_Device.IsConnected
        End SyncLock
    End Function
#End Region
End Class
