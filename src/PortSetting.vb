Imports System.IO.Ports

''' <summary>
''' The Zebra printers' serial settings besides the baud rate: 8 data bits, no parity, one stop
''' bit, no flow control.
''' </summary>
Public NotInheritable Class PortSetting
    Public Const Parity As Parity = IO.Ports.Parity.None
    Public Const DataBits As Integer = 8
    Public Const StopBits As StopBits = IO.Ports.StopBits.One
    Public Const FlowControl As Handshake = Handshake.None
End Class
