' Represents one device reached over UDP and talks to it through the HeiProtocol helpers. Connect
' opens a new socket, and Initialize then reads and caches the type string, node number, node
' name, description and version info. Every request builds a small command buffer and goes through
' SendReceive, which numbers it and hands it to HeiProtocol. Each reply is then split into a
' status code and a payload. Public methods swallow exceptions and report failure as False,
' Nothing or 0.
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation

Public Class HEIDevice

    Public Const PORT As Integer = 28784
    ''' <summary>
    ''' Guards Socket, MsgNumber and the cached fields. Connect, Close, Initialize and SendReceive
    ''' all lock it. Monitor locks are re-entrant for the same thread, so the nested locks taken
    ''' from Connect and Initialize do not deadlock.
    ''' </summary>
    Private SocketLockObj As Object = New Object

    ' Physical address and IP address
    Private _PhysAdrs As PhysicalAddress = PhysicalAddress.None
    Private _IPAdrs As IPAddress = IPAddress.None

    Private Socket As UdpClient = Nothing
    ''' <summary>
    ''' Starts at 0, so the first request is sent as 1. SendReceive wraps from 65535 back to 1, so 0
    ''' is never sent.
    ''' </summary>
    Private MsgNumber As UInt16 = 0

    Private _boxType As String = Nothing
    Private _nodeNumber As Integer = 0
    Private _nodeName As String = Nothing
    Private _description As String = Nothing

    Private _verInfo As HEIDeviceVersionInfo = Nothing

    Public Sub New(PhysAdrs As PhysicalAddress, IPAdrs As IPAddress)
        _PhysAdrs = PhysAdrs
        _IPAdrs = IPAdrs
    End Sub

    ' Use this when we don't know the physical address
    Public Sub New(IPAdrs As IPAddress)
        _PhysAdrs = PhysicalAddress.None
        _IPAdrs = IPAdrs
    End Sub

    Public Property PhysAdrs() As PhysicalAddress
        Get
            Return _PhysAdrs
        End Get
        Set(value As PhysicalAddress)
            _PhysAdrs = value
        End Set
    End Property

    Public Property IPAdrs() As IPAddress
        Get
            Return _IPAdrs
        End Get
        Set(value As IPAddress)
            _IPAdrs = value
        End Set
    End Property

    ''' <summary>
    ''' Needs both an open socket and a type string, so a socket whose device never answered the
    ''' type query counts as not connected, even though it stays open.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If Socket Is Nothing OrElse _boxType Is Nothing Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property Type() As String
        Get
            Return _boxType
        End Get
    End Property

    Public ReadOnly Property NodeNumber() As Integer
        Get
            Return _nodeNumber
        End Get
    End Property

    Public ReadOnly Property NodeName() As String
        Get
            Return _nodeName
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property VersionInfo() As HEIDeviceVersionInfo
        Get
            Return _verInfo
        End Get
    End Property

    Public Function Connect() As Boolean
        ' Closes any earlier socket and clears the type string, so a reconnect always starts
        ' fresh. Close takes the lock itself, so it is called before this method locks.
        If Not Socket Is Nothing Then Close()
        SyncLock (SocketLockObj)
            Try
                ' Binds a free local port on all interfaces, so several devices can be connected
                ' at once; the device answers the port a request came from.
                Socket = New UdpClient(New IPEndPoint(IPAddress.Any, 0))
                ' Any failure while creating the socket or querying the device is swallowed here,
                ' and the result comes only from IsConnected.
                Initialize()
            Catch ex As Exception
            End Try
        End SyncLock
        Return IsConnected
    End Function

    Public Function Close() As Boolean
        SyncLock (SocketLockObj)
            If Not Socket Is Nothing Then
                Socket.Close()
                Socket = Nothing
                ' Only the type string is cleared, which is enough to make IsConnected false. Node
                ' number, name, description and version info keep their last values.
                _boxType = Nothing
                Return True
            End If
        End SyncLock
        Return False
    End Function

    ''' <summary>
    ''' Returns the parsed slot definitions, or Nothing if anything throws.
    ''' </summary>
    Public Function ReadBaseDef() As HEISlotDefinition()
        Try
            Dim CmdBuffer(3 - 1) As Byte
            CmdBuffer(0) = HeiProtocol.MsgType.IDRC
            CmdBuffer(1) = HeiProtocol.MSD.BASE
            CmdBuffer(2) = HeiProtocol.BaseIRCs.BDEF

            Dim RetBuf As Byte() = SendReceive(CmdBuffer)
            Return HeiProtocol.ParseBaseDefData(RetBuf)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' True means a reply arrived, whatever its status, so callers must check RetCode. On OK,
    ''' DataIn receives every byte after DATA_OFFSET; otherwise it becomes a one-byte array.
    ''' </summary>
    Public Function ReadIO(ByRef RetCode As UInt16, ByRef DataIn As Byte()) As Boolean
        Try
            Dim CmdBuffer(3 - 1) As Byte
            CmdBuffer(0) = HeiProtocol.MsgType.IDRC
            CmdBuffer(1) = HeiProtocol.MSD.BASE
            CmdBuffer(2) = HeiProtocol.BaseIRCs.IORC

            Dim RetBuf As Byte() = SendReceive(CmdBuffer)
            If RetBuf Is Nothing Then Return False

            RetCode = HeiProtocol.BytesToUI16(RetBuf, HeiProtocol.CmdInfo.OFFSET_STS)

            If RetCode = HeiProtocol.RetCode.OK Then
                Dim DataLen As Integer = RetBuf.Length - HeiProtocol.CmdInfo.DATA_OFFSET
                ' ReDim without Preserve replaces the caller's array, so a buffer the caller
                ' preallocated is discarded. For example, a 20-byte reply yields 20 minus
                ' DATA_OFFSET bytes.
                ReDim DataIn(DataLen - 1)
                Array.Copy(RetBuf, HeiProtocol.CmdInfo.DATA_OFFSET, DataIn, 0, DataIn.Length)
            Else
                ReDim DataIn(0)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The 256-byte array is replaced inside ReadIO. A non-OK status still reaches ParseIOData,
    ''' holding the one-byte array.
    ''' </summary>
    Public Function ReadIO() As HEISlotIOData()
        Dim RetCode As UInt16
        Try
            Dim DataIn(0 To 255) As Byte
            If Not ReadIO(RetCode, DataIn) Then Return Nothing

            Return HeiProtocol.ParseIOData(DataIn)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function WriteIO(ByRef RetCode As UInt16, DataOut As Byte(), ByRef DataIn As Byte()) As Boolean
        Try
            Dim DataOutOffset As Integer = HeiProtocol.CmdInfo.OFFSET_SIZE
            ' The buffer is sized DATA_OFFSET plus the payload length. The three command bytes are
            ' written from OFFSET_SIZE onward, and DataOut is copied directly after them. For
            ' example, a 10-byte payload gives a buffer of DATA_OFFSET + 10 bytes.
            Dim CmdBuffer(HeiProtocol.CmdInfo.DATA_OFFSET + DataOut.Length - 1) As Byte
            CmdBuffer(DataOutOffset) = HeiProtocol.MsgType.IDWC
            DataOutOffset += 1
            CmdBuffer(DataOutOffset) = HeiProtocol.MSD.BASE
            DataOutOffset += 1
            CmdBuffer(DataOutOffset) = HeiProtocol.BaseIOWCs.IOWC
            DataOutOffset += 1
            Array.Copy(DataOut, 0, CmdBuffer, DataOutOffset, DataOut.Length)

            Dim RetBuf = SendReceive(CmdBuffer)
            If RetBuf Is Nothing Then Return False

            RetCode = HeiProtocol.BytesToUI16(RetBuf, HeiProtocol.CmdInfo.OFFSET_STS)

            If RetCode = HeiProtocol.RetCode.OK Then
                Dim DataLen As Integer = RetBuf.Length - HeiProtocol.CmdInfo.DATA_OFFSET
                ReDim DataIn(DataLen - 1)
                Array.Copy(RetBuf, HeiProtocol.CmdInfo.DATA_OFFSET, DataIn, 0, DataIn.Length)
            Else
                ReDim DataIn(0)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function WriteIO(ByVal Slots As HEISlotIOData()) As HEISlotIOData()
        Dim RetCode As UInt16
        Try
            Dim DataIn(0 To 255) As Byte
            ' BuildIOData turns the slots into the outgoing payload, and the reply is parsed the
            ' same way as in ReadIO.
            If Not WriteIO(RetCode, HeiProtocol.BuildIOData(Slots, True), DataIn) Then Return Nothing

            Return HeiProtocol.ParseIOData(DataIn)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends three command bytes followed by the two bytes of DataType. The five writes fill
    ''' indices OFFSET_SIZE through OFFSET_SIZE + 4, so they fit the five-byte buffer only while
    ''' OFFSET_SIZE is 0. Otherwise the index exception is caught and False is returned.
    ''' </summary>
    Public Function ReadSetupData(DataType As HeiProtocol.DataType, ByRef RetCode As UInt16, ByRef SetupData As Byte()) As Boolean
        Try
            Dim DataOutOffset As Integer = HeiProtocol.CmdInfo.OFFSET_SIZE
            Dim CmdBuffer(5 - 1) As Byte
            CmdBuffer(DataOutOffset) = HeiProtocol.MsgType.IDRC
            DataOutOffset += 1
            CmdBuffer(DataOutOffset) = HeiProtocol.MSD.BASE
            DataOutOffset += 1
            CmdBuffer(DataOutOffset) = HeiProtocol.BaseIRCs.STPDATA
            DataOutOffset += 1
            ' BitConverter uses host byte order. On a little-endian host, index 0 holds the low
            ' byte, so a value of 0x0102 goes out as 0x02 and then 0x01.
            CmdBuffer(DataOutOffset) = BitConverter.GetBytes(CUShort(DataType))(0)
            DataOutOffset += 1
            CmdBuffer(DataOutOffset) = BitConverter.GetBytes(CUShort(DataType))(1)
            DataOutOffset += 1

            Dim RetBuf = SendReceive(CmdBuffer)
            If RetBuf Is Nothing Then Return False

            RetCode = HeiProtocol.BytesToUI16(RetBuf, HeiProtocol.CmdInfo.OFFSET_STS)

            If RetCode = HeiProtocol.RetCode.OK Then
                Dim DataLen As Integer = RetBuf.Length - HeiProtocol.CmdInfo.DATA_OFFSET
                ReDim SetupData(DataLen - 1)
                Array.Copy(RetBuf, HeiProtocol.CmdInfo.DATA_OFFSET, SetupData, 0, SetupData.Length)
            Else
                ReDim SetupData(0)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Fills the object the caller supplies, passing it the whole reply including its header.
    ''' Returns True once any reply arrives; no status code is checked here.
    ''' </summary>
    Public Function ReadVersionInfo(VerInfo As HEIDeviceVersionInfo) As Boolean
        Try
            Dim CmdBuffer(2 - 1) As Byte
            CmdBuffer(0) = HeiProtocol.MsgType.IDRVER

            Dim RetBuf As Byte() = SendReceive(CmdBuffer)
            If RetBuf Is Nothing Then Return False

            VerInfo.SetFromByteArray(RetBuf)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function Initialize() As Boolean
        SyncLock (SocketLockObj)
            ' The type string gates everything else. If it cannot be read, the other queries are
            ' skipped and the cached values stay as they were.
            _boxType = GetTypeString()
            If Not _boxType Is Nothing Then
                ' Some devices don't support all these, but set them 
                ' to a default value
                _nodeNumber = GetNodeNumber()
                _nodeName = GetNodeName()
                _description = GetDescription()
                _verInfo = GetVersionInfo()
            End If
        End SyncLock

        Return Initialize
    End Function

    Public Function GetTypeString() As String
        Dim RetCode As UInt16
        Try
            ' This array only satisfies the ByRef parameter, because ReadSetupData replaces it
            ' with the reply payload.
            Dim SetupData(0 To 128) As Byte
            If Not ReadSetupData(HeiProtocol.DataType.TypeString, RetCode, SetupData) Then Return Nothing
            If RetCode <> HeiProtocol.RetCode.OK Then Return Nothing

            ' Text runs up to the first zero byte of the payload. If there is none, IndexOf
            ' returns -1, GetString throws, and the catch returns Nothing.
            Return ByteArrayToString(SetupData)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetNodeNumber() As Integer
        Dim RetCode As UInt16
        Try
            Dim SetupData(0 To 128) As Byte
            If Not ReadSetupData(HeiProtocol.DataType.NodeNumber, RetCode, SetupData) Then Return 0
            If RetCode <> HeiProtocol.RetCode.OK Then Return 0

            ' The node number is read as a 32-bit integer from the start of the payload. Any
            ' failure gives 0, which Initialize caches unchanged.
            Return HeiProtocol.BytesToInt32(SetupData, 0)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetNodeName() As String
        Dim RetCode As UInt16
        Try
            Dim SetupData(0 To 128) As Byte
            If Not ReadSetupData(HeiProtocol.DataType.NODENAME, RetCode, SetupData) Then Return Nothing
            If RetCode <> HeiProtocol.RetCode.OK Then Return Nothing

            Return ByteArrayToString(SetupData)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetDescription() As String
        Dim RetCode As UInt16
        Try
            Dim SetupData(0 To 128) As Byte
            If Not ReadSetupData(HeiProtocol.DataType.DESCRIPTION, RetCode, SetupData) Then Return Nothing
            If RetCode <> HeiProtocol.RetCode.OK Then Return Nothing

            Return ByteArrayToString(SetupData)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetVersionInfo() As HEIDeviceVersionInfo
        Try
            Dim VerInfo As New HEIDeviceVersionInfo
            ' A fresh object is built for each call, and Nothing is returned instead of a partly
            ' filled one when the request fails.
            If Not ReadVersionInfo(VerInfo) Then VerInfo = Nothing
            Return VerInfo
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function SendReceive(ByVal Buffer As Byte()) As Byte()
        ' The lock is held across numbering, sending and receiving, so concurrent callers cannot
        ' interleave requests on the shared socket or reuse a message number.
        SyncLock (SocketLockObj)
            ' Increment message number unless we're at the max (65535)
            If MsgNumber < 65535 Then
                MsgNumber += 1US
            Else
                MsgNumber = 1
            End If
            Return HeiProtocol.SendReceive(Socket, _IPAdrs, MsgNumber, Buffer)
        End SyncLock
    End Function

    Private Shared Function ByteArrayToString(ByVal Buffer As Byte(), Optional ByVal Offset As Integer = 0) As String
        ' The count argument is the absolute index of the first zero byte. This equals the text
        ' length only when Offset is 0, which is the only value this class passes. For example, a
        ' zero at index 5 yields five characters.
        Return System.Text.Encoding.ASCII.GetString(Buffer, Offset, Array.IndexOf(Buffer, CByte(0), Offset))
    End Function

End Class
