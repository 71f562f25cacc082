Module Module1

    '--- API宣言 ---------
    Public Declare Function ShellExecute Lib "SHELL32" Alias "ShellExecuteA" _
          (ByVal hWnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, _
           ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    Public IniFilePath As String
    Public Pass1 As String
    Public Pass2 As String
    Public Checksum As Crc32Calculator = New Crc32Calculator
    '-------------------------------------------------
    Public ViewMode As Boolean = False

    Public Function FileExec(ByVal fnc As String) As Integer
        Dim P As String
        Dim fn() As String
        fn = Split2(fnc, 1)
        P = conv_Path.EnsureTrailingBackslash(conv_Path.Div_D_F_D(fn(0)))
        FileExec = ShellExecute(IntPtr.Zero, "OPEN", fn(0), fn(1), P, 1)
    End Function
    Public Function Split2(ByVal fnc As String, ByVal N As Integer)

        Dim S(N) As String

        If fnc <> "" Then

            Dim Q As String = ControlChars.Quote
            Dim i, Fg As Integer

            Fg = -1
            i = 0

            Do While i < N

                Dim c As String = Left(fnc, 1)

                If c = Q Then Fg = 0 - Fg

                If c = " " And Fg = -1 Then
                    fnc = Right(fnc, Len(fnc) - 1)
                    i = i + 1
                Else
                    S(i) = S(i) & c
                    fnc = Right(fnc, Len(fnc) - 1)
                End If

                If fnc = "" Then i = N
            Loop

            S(i) = fnc
        End If
        Return S
    End Function

End Module
