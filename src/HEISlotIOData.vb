Option Strict On

Public Class HEISlotIOData
  Public SlotNum As Integer = -1
  Public IODataFormat As Byte 'the slot's HEI I/O data format
  Public IOData(-1) As Byte

  Public ReadOnly Property IsInput() As Boolean
    Get
      ' Slot is input if the byte data format can be input.
      Select Case IODataFormat
        ' Formats 0, 2, 5 and 13 count as both input and output; 14 is input only (17 is output only).
        Case 0, 2, 5, 13, 14
          Return True
        Case Else
          Return False
      End Select
    End Get
  End Property

  Public ReadOnly Property IsOutput() As Boolean
    Get
      ' Slot is output if the data is ouput.
      ' Since the communication protocol overlaps (incorrectly) the IO formats, need to be very specific with the outputs
      ' 0x00: AB 00 01 = Input / Output with bit mask of 1 byte
      ' 0x02: AB 02 01 00 = Input / Output with bit mask of 1 byte
      ' 0x05: AB 05 01 00 = Input / Output with bit mask of 1 byte
      ' 0x0D: AB 0D 01 00 = Input / Output with bit mask of 1 byte
      ' 0x0F: AB 0F 01 = Output Only with bit mask of 1 byte
      ' 0x11: AB 11 01 = Output Only with bit mask of 1 byte
      Select Case IODataFormat
        ' 15 is output only; 14 is not an output here.
        Case 0, 2, 5, 13, 15, 17
          Return True
        Case Else
          Return False
      End Select
    End Get
  End Property

  Friend Function ParseIOData(ByVal data() As Byte, ByVal ndx As Integer) As Integer
    Dim nRead As Integer = ndx

    IODataFormat = data(nRead)
    nRead += 1
    Dim sz As Integer = data(nRead)
    nRead += 1

    If sz = 255 Then
      sz = BitConverter.ToUInt16(data, nRead)
      nRead += 2
    End If
    ' Appends rather than replaces, so several IO blocks for one slot accumulate in IOData.
    Dim nDataAppendNdx As Integer = IOData.Length
    ReDim Preserve IOData(nDataAppendNdx + sz - 1)
    Array.Copy(data, nRead, IOData, nDataAppendNdx, sz)
    nRead += sz

    Return nRead
  End Function

  Friend Function ToBytes() As Byte()
    Dim ndx As Integer
    Dim tmp(9 + IOData.Length - 1) As Byte

    ndx = 0
    tmp(ndx) = CByte(HeiProtocol.HEIConfigBlockType.SlotModuleIOData)
    ndx += 1
    ' SlotNum must be 0 or more, since the default -1 makes CByte throw. Numbers from 255 up take
    ' four bytes.
    If SlotNum < 255 Then
      tmp(ndx) = CByte(SlotNum)
      ndx += 1
    Else
      Array.Copy(BitConverter.GetBytes(SlotNum), 0, tmp, ndx, 4)
      ndx += 4
    End If

    tmp(ndx) = IODataFormat
    ndx += 1

    ' From 255 bytes up the length is the marker 255 followed by a 16-bit length, as
    ' ParseIOData reads it.
    If IOData.Length < 255 Then
      tmp(ndx) = CByte(IOData.Length)
      ndx += 1
    Else
      tmp(ndx) = 255
      Array.Copy(BitConverter.GetBytes(CUShort(IOData.Length)), 0, tmp, ndx + 1, 2)
      ndx += 3
    End If
    Array.Copy(IOData, 0, tmp, ndx, IOData.Length)
    ReDim Preserve tmp(ndx + IOData.Length - 1)

    Return tmp
  End Function
End Class
