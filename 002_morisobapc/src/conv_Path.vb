Public Class conv_Path

    'パスのフォルダ部分 (最後の \ より前) を返す。引用符は外し、無い時は ""
    Public Shared Function Div_D_F_D(ByVal path As String) As String
        Dim p As String = Replace(path, ControlChars.Quote, "")
        Dim i As Integer = InStrRev(Replace(p, "/", "\"), "\")
        If i = 0 Then Return ""
        Div_D_F_D = Left(p, i - 1)
    End Function

    '末尾に \ が無い時だけ付ける
    Public Shared Function EnsureTrailingBackslash(ByVal path As String) As String
        If Right(path, 1) = "\" Then Return path
        EnsureTrailingBackslash = path & "\"
    End Function

End Class
