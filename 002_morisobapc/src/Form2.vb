Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.IO

Public Class Form2

    <STAThread()> Public Shared Sub Main()
        Application.Run(New Form2())
    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Private LoopCount As Integer

    Private Sub subWndProc()

        Dim r() As Byte
        Dim udp As UDPClient2
        Dim remoteEndPoint As IPEndPoint

        Try
            udp = New UDPClient2(15075)
        Catch ex As SocketException
            MsgBox("もりそば用のポートが既に使われている為、現在は利用出来ません", MsgBoxStyle.Information, "もりそばPC")
            Thread.CurrentThread.Abort()
        End Try

        Thread.CurrentThread.IsBackground = True

        While True
            r = udp.Receive(remoteEndPoint)
            If Not r Is Nothing AndAlso r.Length >= 6 Then
                chkData(r)

            End If
            Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        End While
    End Sub

    Public Sub chkData(ByVal DT() As Byte)

        Dim Pass1CRC As Integer = Checksum.ComputeCrc(Pass1, Pass1.Length)
        Dim Pass2CRC As Integer = Checksum.ComputeCrc(Pass2, Pass2.Length)

        Dim cCRC As Integer
        Dim cCMD As Integer

        cCRC = CInt(DT(0)) << 24
        cCRC += CInt(DT(1)) << 16
        cCRC += CInt(DT(2)) << 8
        cCRC += DT(3)

        cCMD = CInt(DT(4)) << 8
        cCMD += DT(5)

        If Pass1 <> "" And Pass1CRC = cCRC Or Pass2 <> "" And Pass2CRC = cCRC Then
            If ViewMode Then
                MsgBox(cCMD.ToString, MsgBoxStyle.Information, "もりそばPC")
            Else
                LoopCount = 0
                goCmd(cCMD)
            End If
        End If
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        NotifyIcon1.Dispose() 'Mono の NotifyIcon は components に入らないので、ここで片付ける
        Me.Dispose()
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Dim f1 As Form1 = New Form1
        f1.ShowDialog()
    End Sub

    'フォームは表示が済んでから UI スレッドで隠す (受信スレッドから隠すと Mono では止まる事がある)
    Private Sub Form2_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.Visible = False
    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IniFilePath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\morisoba_pc.ini"
        Pass1 = IniFile.Gini("MAIN", "PASS1", "", IniFilePath)
        Pass2 = IniFile.Gini("MAIN", "PASS2", "", IniFilePath)

        Dim pThread As Thread
        If Pass1 = "" Then
            Dim f1 As Form1 = New Form1
            f1.ShowDialog()
        End If

        pThread = New Thread(AddressOf subWndProc)
        pThread.Start()

    End Sub
    Public Sub goCmd(ByVal N As Integer)

        Dim setting As String
        setting = IniFile.Gini("MAIN", N.ToString, "", IniFilePath)

        If setting <> "" Then
            Dim parts() As String

            parts = Split(setting, " ", 2)
            Dim kind As Double = Val(parts(0))

            If kind = 1 Then
                FileExec(parts(1))
            ElseIf kind = 2 Then
                LoopCount = LoopCount + 1
                If LoopCount < 500 Then
                    goCmd(CInt(Val(parts(1))))
                Else
                    MsgBox("動作割り当ての設定がループしている可能性があります" & vbCrLf & "確認して下さい", MsgBoxStyle.Critical, "もりそばPC")
                End If

            End If
        End If
    End Sub

End Class
