' Holds the state of one reader: connection and login settings, one socket, several packet queues
' each paired with an AutoResetEvent, Boolean flags for which kinds of reply are awaited, and
' integer status codes. Because the class is Partial, every part of it shares these fields.
Imports System.Net.Sockets
Imports System.Threading

Partial Public Class RfidReader
    Private Const ProtocolVersion As String = "1.0.0.0"

#Region "Variable Declaration"
    Private _address As String
    Private _port As Integer
    Private _channelId As Byte
    Private _priority As Byte
    Private _mode As Byte
    Private _userName As String
    Private _password As String
    ' Antenna Control
    Private _activeAntenna As Antenna
    ' Socket
    Private _connection As System.Net.Sockets.Socket
    ''' <summary>
    ''' An AutoResetEvent releases one waiting thread for each Set and then resets itself, so each
    ''' signal wakes only a single waiter.
    ''' </summary>
    Private _replyQueue As Queue(Of Packet)
    Private _replyReceived As AutoResetEvent
    Private _collectedReplies As List(Of Packet)
    Private _fieldReadSignal As AutoResetEvent

    Private _getIoQueue As Queue(Of Packet)
    Private _getIoSignal As AutoResetEvent
    Private _parameterBlockQueue As Queue(Of Packet)
    Private _parameterBlockSignal As AutoResetEvent
    Private _antennaStatusQueue As Queue(Of Packet)
    Private _antennaStatusSignal As AutoResetEvent

    ''' <summary>
    ''' Boolean fields start False, so no read or reply is marked as awaited until code sets a flag.
    ''' </summary>
    Private _isReadingField As Boolean
    Private _awaitingSetOutput As Boolean
    Private _awaitingInputNotification As Boolean
    Private _awaitingGetIo As Boolean
    Private _awaitingParameterBlock As Boolean
    Private _awaitingAntennaStatus As Boolean
    Private _awaitingSetParameterBlock As Boolean
    Private _lastError As Integer
    Private _retryCount As Integer
    Private _timeoutMs As Integer
    'Return Code  
    Private Const ByteLimit As Integer = 255
    ''' <summary>
    ''' Zero means success and each failure kind has its own negative value.
    ''' </summary>
    Private Const StatusOk As Integer = 0 ' Ok 
    Private Const StatusError As Integer = -1
    Private Const StatusFailed As Integer = -2
    Private Const StatusTimeout As Integer = -3
    Private Const StatusClosed As Integer = -4
    Private Const StatusAborted As Integer = -5
    Private Const StatusDenied As Integer = -7
    ''' <summary>
    ''' Shared, so all instances use one table, which stays Nothing until it is assigned.
    ''' </summary>
    Private Shared _crcTable() As Integer
    Private _inputLevelHandler As InputLevelChangeDelegate

#End Region
End Class
