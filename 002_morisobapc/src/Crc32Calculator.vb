Public Class Crc32Calculator

    Dim crc_table(256) As Long
    Dim crc_table_computed As Integer = 0

    Public Sub make_crc_table()
        Dim c As Integer
        Dim n As Integer
        Dim k As Integer

        For n = 0 To 255
            c = n
            For k = 0 To 7
                If (c And &H1) <> 0 Then
                    c = &HEDB88320 Xor (c >> 1)
                Else
                    c = c >> 1
                End If
            Next
            crc_table(n) = c
        Next
        crc_table_computed = 1
    End Sub

    Public Function update_crc(ByVal crc As Integer, ByVal buf As String, ByVal len As Long) As Integer
        Dim c As Integer = crc
        Dim n As Integer

        If crc_table_computed = 0 Then
            make_crc_table()
        End If

        For n = 0 To CInt(len - 1)
            c = CInt(crc_table((c Xor Asc(buf.Chars(n))) And 255) Xor (c >> 8))
        Next

        Return c
    End Function

    Public Function ComputeCrc(ByVal buf As String, ByVal len As Long) As Integer
        ComputeCrc = update_crc(&HFFFFFFFF, buf, len) Xor &HFFFFFFFF
    End Function

End Class
