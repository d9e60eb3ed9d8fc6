' Decodes device version records from a byte buffer: HEIDeviceVersionInfo reads a count from byte
' 0 and passes fixed offsets to HEIDeviceVersion.SetFromByteArray, which reads major, minor and a
' 16-bit build. Each fill replaces the boot version, OS version and extension list, so nothing
' from an earlier buffer survives.
Option Strict On

Public Class HEIDeviceVersion
  Public Major As Byte
  Public Minor As Byte
  Public Build As UInt16

  Public Sub New()

  End Sub

  Public Sub New(ByVal Major As Byte, ByVal Minor As Byte, ByVal Build As UInt16)
    Me.Major = Major
    Me.Minor = Minor
    Me.Build = Build
  End Sub

  ''' <summary>
  ''' Fewer than four bytes from StartIndex leave the version at 0.0.00000 instead of reading.
  ''' </summary>
  Public Sub SetFromByteArray(ByVal ByteArray() As Byte, Optional ByVal StartIndex As Integer = 0)
    If ByteArray.Length - StartIndex > 3 Then
      Major = ByteArray(StartIndex)
      Minor = ByteArray(StartIndex + 1)
      Build = BitConverter.ToUInt16(ByteArray, StartIndex + 2)
    Else
      Major = 0
      Minor = 0
      Build = 0
    End If
  End Sub

  Public Overrides Function ToString() As String
    ' Build is zero-padded to five digits, so version 1.2 with build 37 prints as 1.2.00037.
    Return String.Concat(New String() {CStr(Me.Major), ".", CStr(Me.Minor), ".", Format(Me.Build, "00000")})
  End Function
End Class

Public Class HEIDeviceVersionInfo
  Public BootVersion As New HEIDeviceVersion
  Public OSVersion As New HEIDeviceVersion
  Public OSExt As New List(Of HEIDeviceVersion)

  Public Sub SetFromByteArray(ByVal ByteArray() As Byte)
    ' New objects are made here, so a buffer under 24 bytes leaves both versions at 0.0.00000 and
    ' the list empty.
    BootVersion = New HEIDeviceVersion
    OSVersion = New HEIDeviceVersion
    OSExt = New List(Of HEIDeviceVersion)

    If ByteArray.Length >= 24 Then
      Dim nNumOsVers As Integer = CInt(ByteArray(0))
      If nNumOsVers > 0 Then
        BootVersion.SetFromByteArray(ByteArray, 8)
      End If
      If nNumOsVers > 1 Then
        OSVersion.SetFromByteArray(ByteArray, 11)
      End If
      If nNumOsVers >= 2 Then
        Dim nNumOSExt As Integer = CInt(ByteArray(14))
        ' The count in byte 0 caps how many extensions are read: with 8 there, at most (8-2)\3 = 2
        ' are read, from offsets 15 and 18.
        If nNumOSExt > (nNumOsVers - 2) \ 3 Then
          nNumOSExt = (nNumOsVers - 2) \ 3
        End If
        For nOSExt As Integer = 0 To nNumOSExt - 1
          Dim osInfo As New HEIDeviceVersion
          osInfo.SetFromByteArray(ByteArray, 15 + (nOSExt * 3))
          OSExt.Add(osInfo)
        Next
      End If
    End If

  End Sub
End Class
