Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        CheckBox1.Checked = ViewMode
    End Sub

    'OK: 入力のあるパスワードは CRC の16進文字列にして保存する (ini にパスワードそのものは残さない)
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If TextBox1.Text <> "" Then
            Pass1 = Hex(Checksum.ComputeCrc(TextBox1.Text, TextBox1.Text.Length))
            IniFile.Wini("MAIN", "PASS1", Pass1, IniFilePath)
        End If
        If TextBox2.Text <> "" Then
            Pass2 = Hex(Checksum.ComputeCrc(TextBox2.Text, TextBox2.Text.Length))
            IniFile.Wini("MAIN", "PASS2", Pass2, IniFilePath)
        End If
        ViewMode = CheckBox1.Checked
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
