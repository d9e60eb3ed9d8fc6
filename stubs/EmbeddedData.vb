' Stand-in for the program's hidden embedded data, which this source does not hold.
' EmbeddedStringReader gives an empty text for every offset. EmbeddedDataReader gives 0 for
' every offset, except those listed in embedded-data.txt (compiled into the program as a
' resource): there it gives the number that the code around that read needs to run at all.
Imports System.IO

Namespace Global.Holders

    Friend NotInheritable Class EmbeddedStringReader
        Public Shared Function ReadString(offset As Integer) As String
            Return String.Empty
        End Function
    End Class

    Friend NotInheritable Class EmbeddedDataReader
        Private Shared ReadOnly _values As Dictionary(Of Integer, Long) = LoadValues()

        Public Shared Function ReadInt32(offset As Integer) As Integer
            Return CInt(ReadInt64(offset))
        End Function

        Public Shared Function ReadInt64(offset As Integer) As Long
            Dim value As Long
            If _values.TryGetValue(offset, value) Then Return value
            Return 0
        End Function

        ' Each line of embedded-data.txt: offset, value, then the reason; "#" starts a comment.
        Private Shared Function LoadValues() As Dictionary(Of Integer, Long)
            Dim values As New Dictionary(Of Integer, Long)
            Using stream = GetType(EmbeddedDataReader).Assembly.GetManifestResourceStream("embedded-data.txt"),
                  reader As New StreamReader(stream)
                Do While reader.Peek() >= 0
                    Dim line = reader.ReadLine().Split("#"c)(0).Trim()
                    If line.Length = 0 Then Continue Do
                    Dim fields = line.Split({" "c, ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                    values(Integer.Parse(fields(0))) = Long.Parse(fields(1))
                Loop
            End Using
            Return values
        End Function
    End Class

End Namespace
