' Builds fixed-layout command byte arrays for a connected reader, and each method throws if
' IsConnected is false. setInputNotification and ReadFullField pass their array to SendCommand and
' wait up to 100 ms on a reset wait handle. They then read reply packets from shared collections,
' and a Quality value with bit 7 set marks an error whose first payload byte goes into _lastError.
' Each raises a flag (_awaitingInputNotification or _isReadingField) before sending and lowers it
' before returning.
Imports System.Threading

Partial Public Class RfidReader

    Public Function setInputNotification(ByVal InputPins As Byte, ByVal Interval As Byte) As Boolean
        Dim return_value As Boolean = False
        Dim writeBuf(5) As Byte
        If Not IsConnected Then Throw New Exception("C# to VB Error: 70106")
        writeBuf(1) = &H1%
        writeBuf(2) = &H66%
        writeBuf(3) = InputPins
        writeBuf(4) = Interval
        ' The signal is reset and the queue emptied before sending, so a reply left over from an
        ' earlier command can't satisfy this wait.
        _replyReceived.Reset()
        _replyQueue.Clear()
        _awaitingInputNotification = True
        If SendCommand(writeBuf) Then
            If _replyReceived.WaitOne(100, False) Then
                Dim c As Packet = _replyQueue.Dequeue()
                ' Bit 7 of Quality flags a failure, and the first payload byte is kept in
                ' _lastError as the error code.
                If ((c.Quality >> 7) And &H1%) = &H1% Then
                    _lastError = c.Payload(0)
                Else
                    return_value = True
                End If
            Else
                Debug.WriteLine("C# to VB Error: 70353")
            End If
        End If
        ' Reached on every path that does not throw, so the awaiting flag is cleared even when
        ' sending or waiting fails.
        _awaitingInputNotification = False
        Return return_value
    End Function

    Public Function ReadFullField(ByRef TagList As List(Of RFIDTag)) As Boolean
        Dim numTagsRead As Integer
        Dim return_value As Boolean = False
        Dim readBuf(-1 + 3 * 1) As Byte
        If Not IsConnected Then Throw New Exception("C# to VB Error: 70106")
        readBuf(0) = &H0%
        readBuf(1) = &H22%
        readBuf(2) = CByte(_activeAntenna)
        ' Clearing the collected replies and resetting the signal before sending keeps packets
        ' from an earlier read out of this pass.
        _collectedReplies.Clear()
        _fieldReadSignal.Reset()
        _isReadingField = True
        If SendCommand(readBuf) Then
            If _fieldReadSignal.WaitOne(100, False) Then
                For Each [in] As Packet In _collectedReplies
                    ' An error packet returns False at once, but tags already added from earlier
                    ' packets stay in the caller's list.
                    If (([in].Quality >> 7) And &H1%) = &H1% Then
                        _lastError = [in].Payload(0)
                        _isReadingField = False
                        Return False
                    ElseIf ([in].Quality And &H3F%) = 33% Then
                        numTagsRead = [in].Payload(3)
                        Dim tagAntenna As Antenna = CType([in].Payload(10), Antenna)
                        Dim offset As Integer = 13
                        ' Each record begins with a flag byte, and its ID starts two bytes later.
                        ' If both low bits are set, the ID is 12 bytes; otherwise it is 8. For
                        ' example, a 12-byte record then an 8-byte one move offset from 13 to 27
                        ' to 37.
                        For i As Integer = 1 To numTagsRead
                            Dim tagProtocol As RFIDProtocol
                            If (([in].Payload(offset) >> 3) And 1%) = 1% Then
                                tagProtocol = RFIDProtocol.GEN2
                            ElseIf (([in].Payload(offset) >> 2) And 1%) = 1% Then
                                tagProtocol = RFIDProtocol.IPX256
                            Else
                                tagProtocol = RFIDProtocol.IPX64
                            End If

                            Dim t As RFIDTag
                            If ([in].Payload(offset) And 3%) = 3% Then
                                Dim id(-1 + 12%) As Byte
                                Array.Copy([in].Payload.ToArray(), offset + 2, id, 0, 12%)
                                ' The ID bytes are reversed into the opposite byte order before
                                ' the tag is built.
                                Array.Reverse(id)
                                t = New RFIDTag(id, tagProtocol, tagAntenna)
                                offset += 2 + 12%
                            Else
                                Dim id(-1 + 8%) As Byte
                                Array.Copy([in].Payload.ToArray(), offset + 2, id, 0, 8%)
                                Array.Reverse(id)
                                t = New RFIDTag(id, tagProtocol, tagAntenna)
                                offset += 2 + 8%
                            End If
                            ' Tags are appended, so the list is never cleared here.
                            TagList.Add(t)
                        Next i
                    ElseIf ([in].Quality And &HFF%) = 255% Then
                        return_value = True
                    End If
                Next [in]
            Else
                Debug.WriteLine("C# to VB Error: 70420")
            End If
        End If
        _isReadingField = False
        ' The result depends only on the count from the last tag packet, since numTagsRead is
        ' overwritten for each one.
        Return numTagsRead > 0
    End Function

    Public Function ReadWithPayload(ByVal BITLEN As Integer, ByRef TagList As List(Of RFIDTag)) As Boolean
        Dim readBuf(10) As Byte
        If Not IsConnected Then Throw New Exception("C# to VB Error: 70106")
        readBuf(0) = &H0%
        readBuf(1) = &H23%
        readBuf(2) = &H8%
        readBuf(3) = &H27%
        readBuf(4) = &H10%
        readBuf(5) = &H30%
        ' CByte throws OverflowException if BITLEN is outside 0 to 255.
        readBuf(7) = CByte(BITLEN)
        Return True
    End Function

    Public Function WriteTag(ByVal IDLength As TagLength, ByVal EraseOpts As EraseOptions, ByVal WriteOpts As WriteOptions, ByVal IDBytes() As Byte, ByVal DataBytes() As Byte, ByVal DataBitLen As Integer, ByRef WriteError As Integer) As Integer
        Dim writeBuf(-1) As Byte
        Dim IDByteLen As Integer
        Dim totalPayLen As Integer
        Dim mdErr(-1) As Byte
        _lastError = 0%
        WriteError = 0%
        If Not IsConnected Then Throw New Exception("C# to VB Error: 70106")
        ' The ID length selects an 8-byte or 12-byte ID, and an unrecognised value returns
        ' &HFFFFFF before anything is built.
        Select Case IDLength
            Case TagLength.LARGE
                IDByteLen = 12%
            Case TagLength.SMALL
                IDByteLen = 8%
            Case Else
                Return &HFFFFFF%
        End Select
        Select Case WriteOpts
            Case WriteOptions.WRITE_NO_DATA
                totalPayLen = 9% + IDByteLen
                ReDim writeBuf(totalPayLen - 1)
            Case WriteOptions.WRITE_DATA_VERIFY_ID_AND_DATA, WriteOptions.WRITE_DATA_NO_VERIFY_ID
                ' Writing data adds five bytes: a zero byte and four data bytes. For example,
                ' LARGE with data gives 26 bytes, and byte 1 holds 28.
                totalPayLen = 14% + IDByteLen
                ReDim writeBuf(totalPayLen - 1)
            Case Else
                Return &HFFFFFF%
        End Select
        ' ReDim Preserve makes new arrays that are zero-padded or truncated to exactly the ID
        ' length and four data bytes. The caller's arrays are therefore neither resized nor
        ' reversed.
        ReDim Preserve IDBytes(IDByteLen - 1)
        ReDim Preserve DataBytes(3)
        writeBuf(0) = &H0%
        writeBuf(1) = CByte(totalPayLen + 2%)
        writeBuf(2) = &H24%
        writeBuf(3) = CByte(_activeAntenna)
        writeBuf(4) = CByte(IDLength)
        writeBuf(5) = &H60%
        Array.Reverse(IDBytes)
        Array.Copy(IDBytes, 0, writeBuf, 6, IDByteLen)
        ' The erase and write options follow the ID directly, at 6 + IDByteLen and 7 + IDByteLen.
        writeBuf(6 + IDByteLen) = CByte(EraseOpts)
        writeBuf(7 + IDByteLen) = CByte(WriteOpts)
        If WriteOpts <> WriteOptions.WRITE_NO_DATA Then
            writeBuf(8 + IDByteLen) = &H0%
            Array.Copy(DataBytes, 0, writeBuf, 9 + IDByteLen, 4%)
        End If
        ' The final byte is always &HFF, placed right after the data bytes or, without data, right
        ' after the write option.
        writeBuf(totalPayLen - 1) = &HFF%
        If _lastError < 0 And (_lastError = &H0%) = False Then
        ElseIf _lastError <> &H0% Then
            If mdErr(0) <> &H0% Then
                WriteError = mdErr(0)
            End If
        End If
        ' _lastError was cleared to zero at the start and nothing here changes it.
        Return _lastError
    End Function

    Public Function SetNoHopFrequency(ByVal [step] As Boolean) As Boolean
        Dim writeBuf(8) As Byte
        If Not IsConnected Then Throw New Exception("C# to VB Error: 70106")
        writeBuf(0) = &H0%
        writeBuf(1) = &H5%
        writeBuf(2) = &H25%
        writeBuf(3) = &H3%
        writeBuf(4) = &H13%
        ' The step flag is encoded at byte 5 as 1 or 0, and the remaining three bytes are zero.
        If [step] Then
            writeBuf(5) = &H1%
        Else
            writeBuf(5) = &H0%
        End If
        writeBuf(6) = &H0%
        writeBuf(7) = &H0%
        writeBuf(8) = &H0%
    End Function
End Class
