Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.Text = "パスワード1"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(96, 8)
        Me.TextBox1.PasswordChar = "*"c
        Me.TextBox1.Size = New System.Drawing.Size(144, 19)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.Text = "パスワード2"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(96, 36)
        Me.TextBox2.PasswordChar = "*"c
        Me.TextBox2.Size = New System.Drawing.Size(144, 19)
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(8, 64)
        Me.CheckBox1.Size = New System.Drawing.Size(232, 20)
        Me.CheckBox1.Text = "受信した番号を表示する"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(48, 96)
        Me.Button1.Size = New System.Drawing.Size(72, 24)
        Me.Button1.Text = "OK"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(136, 96)
        Me.Button2.Size = New System.Drawing.Size(72, 24)
        Me.Button2.Text = "キャンセル"
        '
        'Form1
        '
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(248, 128)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.TextBox1, Me.Label2, Me.TextBox2, Me.CheckBox1, Me.Button1, Me.Button2})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Form1"
        Me.Text = "もりそばPC 設定"

    End Sub

End Class
