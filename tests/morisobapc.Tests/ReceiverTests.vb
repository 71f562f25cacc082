'もりそばPC の IniFile, Form1 と受信 (Form2.chkData) を、プログラム自身のコードで試す
Public Class ReceiverTests
    Implements IDisposable

    Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(Form2).Assembly.Location)
    ReadOnly Ini As String = Path.Combine(Dir, "test_pc.ini")

    Public Sub New()
        File.Delete(Ini)
        IniFilePath = Ini
        Pass1 = ""
        Pass2 = ""
        ViewMode = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ViewMode = False
    End Sub

    <Fact>
    Public Sub IniFileReadsWritesListsAndDeletes()
        IniFile.Wini("MAIN", "PASS1", "ABC", Ini)
        IniFile.Wini("main", "1", "1 touch x", Ini)
        IniFile.Wini("SUB", "K", "V", Ini)
        Assert.Equal("ABC", IniFile.Gini("Main", "pass1", "", Ini))
        Assert.Equal("1 touch x", IniFile.Gini("MAIN", "1", "", Ini))
        Assert.Equal("def", IniFile.Gini("MAIN", "2", "def", Ini))
        Assert.Equal({"PASS1", "1"}, IniFile.GiniKeyN("MAIN", Ini))
        Assert.Equal({"MAIN", "SUB"}, IniFile.GiniSec(Ini))

        IniFile.Wini("MAIN", "PASS1", "", Ini)
        Assert.Equal({"1"}, IniFile.GiniKeyN2("MAIN", Ini))
        Call New IniFile().ini_Del_SecN("SUB", Ini)
        Assert.Equal({"MAIN"}, IniFile.GiniSec(Ini))
        Assert.Equal("", IniFile.Gini("SUB", "K", "", Ini))
    End Sub

    <Fact>
    Public Sub SettingsOkSavesTheHexCrcAndTheViewMode()
        Pass2 = "KEPT"
        Using f As New Form1
            f.Show()
            f.TextBox1.Text = "soba"
            f.CheckBox1.Checked = True
            f.Button1.PerformClick()
        End Using
        Assert.Equal("E7D0966F", Pass1)
        Assert.Equal("E7D0966F", IniFile.Gini("MAIN", "PASS1", "", Ini))
        Assert.Equal("KEPT", Pass2)
        Assert.Equal("", IniFile.Gini("MAIN", "PASS2", "", Ini))
        Assert.True(ViewMode)
    End Sub

    <Fact>
    Public Sub APortInUseCannotBeOpenedAgain()
        Using first As New UDPClient2(15085)
            Assert.Throws(Of System.Net.Sockets.SocketException)(Function() New UDPClient2(15085))
        End Using
    End Sub

End Class
