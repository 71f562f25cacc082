'もりそばPC の IniFile, Form1 と受信 (Form2.chkData) を、プログラム自身のコードで試す
Public Class ReceiverTests

    Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(Form2).Assembly.Location)
    ReadOnly Ini As String = Path.Combine(Dir, "test_pc.ini")

    Public Sub New()
        File.Delete(Ini)
        IniFilePath = Ini
        Pass1 = ""
        Pass2 = ""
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

    'もりそばが "soba" で番号 N を送る時のパケット
    Shared Function Packet(ByVal N As Byte) As Byte()
        Return New Byte() {&HE3, &H2A, &H9E, &H25, 0, N}
    End Function

    Shared Function Appears(ByVal fn As String) As Boolean
        Dim until As Date = Now.AddSeconds(5)
        Do Until File.Exists(fn) Or Now > until
            Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop
        Return File.Exists(fn)
    End Function

    Sub Receive(ByVal DT() As Byte)
        Using f As New Form2
            f.chkData(DT)
            f.MenuItem3.PerformClick()
        End Using
    End Sub

    'morisoba_pc.ini を読んで隠れ、15075 で受けたパケットを実行し、終了で閉じる
    <Fact>
    Public Sub StartListensAndRunsAPacketThenExits()
        Dim made As String = Path.Combine(Dir, "made0")
        File.Delete(made)
        File.WriteAllText(Path.Combine(Dir, "morisoba_pc.ini"), "[MAIN]" & vbLf & "PASS1=E7D0966F" & vbLf & "1=1 touch " & made & vbLf)
        Using f As New Form2, udp As New System.Net.Sockets.UdpClient
            f.Show()
            Dim until As Date = Now.AddSeconds(5)
            Do While f.Visible And Now < until
                Application.DoEvents()
            Loop
            Assert.False(f.Visible)
            Assert.Equal("E7D0966F", Pass1)
            udp.Send(New Byte() {1, 2, 3}, 3, "127.0.0.1", 15075)
            udp.Send(New Byte() {}, 0, "127.0.0.1", 15075)
            udp.Send(Packet(1), 6, "127.0.0.1", 15075)
            Assert.True(Appears(made))
            f.MenuItem3.PerformClick()
            Assert.True(f.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub APacketWithPass2FollowsAChainToAProgramInItsFolder()
        Dim folder As String = Path.Combine(Dir, "a b")
        Directory.CreateDirectory(folder)
        File.Delete(Path.Combine(folder, "made2"))
        File.WriteAllText(Path.Combine(folder, "mk.sh"), "#!/bin/sh" & vbLf & "touch ""$1""" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(folder, "mk.sh") & """").WaitForExit()
        Pass1 = "0"
        Pass2 = "E7D0966F"
        IniFile.Wini("MAIN", "2", "2 4", Ini)
        IniFile.Wini("MAIN", "4", "1 """ & Path.Combine(folder, "mk.sh") & """ made2", Ini)
        Receive(Packet(2))
        Assert.True(Appears(Path.Combine(folder, "made2")))
    End Sub

    <Fact>
    Public Sub APacketWithAnotherPasswordStartsNothing()
        Dim made As String = Path.Combine(Dir, "made3")
        File.Delete(made)
        Pass1 = "12345678"
        IniFile.Wini("MAIN", "1", "1 touch " & made, Ini)
        Receive(Packet(1))
        System.Threading.Thread.Sleep(1000)
        Assert.False(File.Exists(made))
    End Sub

    <Fact>
    Public Sub Split2KeepsAQuotedPathWithSpacesWhole()
        Assert.Equal({"""C:\Program Files\a.exe""", "-x y"}, Split2("""C:\Program Files\a.exe"" -x y", 1))
    End Sub

    <Fact>
    Public Sub APortInUseCannotBeOpenedAgain()
        Using first As New UDPClient2(15085)
            Assert.Throws(Of System.Net.Sockets.SocketException)(Function() New UDPClient2(15085))
        End Using
    End Sub

End Class
