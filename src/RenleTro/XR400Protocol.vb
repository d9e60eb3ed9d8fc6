Namespace Global.RenleTro.Protocol.Reader

    ''' <summary>
    ''' The XR400 reader's set-parameter-block command: its bytes, their positions and the reply's
    ''' error flag.
    ''' </summary>
    Public NotInheritable Class XR400Protocol
        Public Const ParameterBlock As Integer = 11
        Public Const FirstByte As Integer = 0
        Public Const CommandOne As Integer = 1
        Public Const DeviceBroadcast As Byte = 0
        Public Const SetParameterInstruction As Byte = &H20
        ' The antenna byte (at 1 + AntennaByte) holds one antenna's bit.
        Public Const AntennaByte As Integer = 1
        Public Const Antenna1bit As Integer = 1
        Public Const Antenna2bit As Integer = 2
        Public Const Antenna3bit As Integer = 4
        Public Const Antenna4bit As Integer = 8
        Public Const All As Integer = Antenna1bit Or Antenna2bit Or Antenna3bit Or Antenna4bit
        Public Const PowerLevelByte As Integer = 3
        Public Const EnvironmentByte As Integer = 4
        Public Const CombinedByte As Integer = 5
        Public Const TargetByte As Integer = 6
        Public Const Session_QByte As Integer = 7
        Public Const ReservedByte As Integer = 8
        Public Const TagProtocolByte As Integer = 9
        Public Const WritePowerByte As Integer = 10
        Public Const DefaultTargetByte As Byte = 0
        Public Const DefaultSessionQByte As Byte = 4
        Public Const DefaultReservedByte As Byte = 0
        ' A reply's Quality has the error flag in bit 7.
        Public Const ErrorBitShift As Integer = 7
        Public Const ErrorBit As Integer = 1
    End Class

End Namespace
