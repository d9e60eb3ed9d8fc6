' Parses one slot record from a given index and returns the index just past it, so records can be
' read back to back.
Option Strict On

Public Class HEISlotDefinition
  Public SlotNum As Integer = -1
  Public ModuleId As Byte
  Public ModuleType As Byte
  Public ModuleTypeData(-1) As Byte

  Friend Function ParseSlot(ByVal data() As Byte, ByVal ndx As Integer) As Integer
    Dim nRead As Integer = ndx

    nRead += 3 '#Skip Implementation ID (2-byte) and Implementer Code (Short Company ID)
    Dim len As Integer = data(nRead)
    nRead += 1
    ' A length byte of 255 means the real length follows as two bytes.
    If len = 255 Then
      len = BitConverter.ToUInt16(data, nRead)
      nRead += 2
    End If
    ModuleType = data(nRead)
    nRead += 1
    ModuleId = data(nRead)
    nRead += 1

    ReDim ModuleTypeData(len - 1)
    Array.Copy(data, nRead, ModuleTypeData, 0, len)
    nRead += len

    Return nRead
  End Function
End Class
