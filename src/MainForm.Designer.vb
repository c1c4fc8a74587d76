<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ID = New System.Windows.Forms.TextBox()
        Me.pass = New System.Windows.Forms.TextBox()
        Me.LANDANORNo = New System.Windows.Forms.TextBox()
        Me.LANDANORLabel = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.savedir = New System.Windows.Forms.TextBox()
        Me.filebtn = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BaseURL = New System.Windows.Forms.TextBox()
        Me.Status = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.CheckName = New System.Windows.Forms.CheckBox()
        Me.ToTextButton = New System.Windows.Forms.Button()
        Me.Status.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(271, 142)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(76, 29)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "実行"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 103)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "ユーザID"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 126)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "パスワード"
        '
        'ID
        '
        Me.ID.Location = New System.Drawing.Point(70, 97)
        Me.ID.Name = "ID"
        Me.ID.Size = New System.Drawing.Size(100, 19)
        Me.ID.TabIndex = 4
        '
        'pass
        '
        Me.pass.Location = New System.Drawing.Point(70, 126)
        Me.pass.Name = "pass"
        Me.pass.Size = New System.Drawing.Size(100, 19)
        Me.pass.TabIndex = 5
        Me.pass.UseSystemPasswordChar = True
        '
        'LANDANORNo
        '
        Me.LANDANORNo.Location = New System.Drawing.Point(70, 72)
        Me.LANDANORNo.Name = "LANDANORNo"
        Me.LANDANORNo.Size = New System.Drawing.Size(100, 19)
        Me.LANDANORNo.TabIndex = 3
        Me.LANDANORNo.Text = "sen04"
        '
        'LANDANORLabel
        '
        Me.LANDANORLabel.AutoSize = True
        Me.LANDANORLabel.Location = New System.Drawing.Point(8, 75)
        Me.LANDANORLabel.Name = "LANDANORLabel"
        Me.LANDANORLabel.Size = New System.Drawing.Size(39, 12)
        Me.LANDANORLabel.TabIndex = 7
        Me.LANDANORLabel.Text = "SFO期"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 12)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "保存先"
        '
        'savedir
        '
        Me.savedir.Location = New System.Drawing.Point(70, 22)
        Me.savedir.Name = "savedir"
        Me.savedir.Size = New System.Drawing.Size(209, 19)
        Me.savedir.TabIndex = 1
        '
        'filebtn
        '
        Me.filebtn.Location = New System.Drawing.Point(285, 22)
        Me.filebtn.Name = "filebtn"
        Me.filebtn.Size = New System.Drawing.Size(62, 19)
        Me.filebtn.TabIndex = 2
        Me.filebtn.Text = "ブラウズ"
        Me.filebtn.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 12)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "ベースURL"
        '
        'BaseURL
        '
        Me.BaseURL.Location = New System.Drawing.Point(70, 48)
        Me.BaseURL.Name = "BaseURL"
        Me.BaseURL.Size = New System.Drawing.Size(209, 19)
        Me.BaseURL.TabIndex = 10
        Me.BaseURL.Text = "http://bbs.example/cgi-bin/"
        '
        'Status
        '
        Me.Status.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.Status.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        Me.Status.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.Status.Location = New System.Drawing.Point(0, 208)
        Me.Status.Name = "Status"
        Me.Status.Size = New System.Drawing.Size(363, 22)
        Me.Status.TabIndex = 11
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(117, 17)
        Me.StatusLabel.Text = "ToolStripStatusLabel1"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'CheckName
        '
        Me.CheckName.AutoSize = True
        Me.CheckName.Location = New System.Drawing.Point(70, 151)
        Me.CheckName.Name = "CheckName"
        Me.CheckName.Size = New System.Drawing.Size(123, 16)
        Me.CheckName.TabIndex = 12
        Me.CheckName.Text = "スレッド名で保存する"
        Me.CheckName.UseVisualStyleBackColor = True
        '
        'ToTextButton
        '
        Me.ToTextButton.Location = New System.Drawing.Point(271, 177)
        Me.ToTextButton.Name = "ToTextButton"
        Me.ToTextButton.Size = New System.Drawing.Size(76, 28)
        Me.ToTextButton.TabIndex = 13
        Me.ToTextButton.Text = "テキスト変換"
        Me.ToTextButton.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(363, 230)
        Me.Controls.Add(Me.ToTextButton)
        Me.Controls.Add(Me.CheckName)
        Me.Controls.Add(Me.Status)
        Me.Controls.Add(Me.BaseURL)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.filebtn)
        Me.Controls.Add(Me.savedir)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LANDANORLabel)
        Me.Controls.Add(Me.LANDANORNo)
        Me.Controls.Add(Me.pass)
        Me.Controls.Add(Me.ID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "MainForm"
        Me.Text = "LANDANOR 会議室LOG保存機"
        Me.Status.ResumeLayout(False)
        Me.Status.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ID As System.Windows.Forms.TextBox
    Friend WithEvents pass As System.Windows.Forms.TextBox
    Friend WithEvents LANDANORNo As System.Windows.Forms.TextBox
    Friend WithEvents LANDANORLabel As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents savedir As System.Windows.Forms.TextBox
    Friend WithEvents filebtn As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BaseURL As System.Windows.Forms.TextBox
    Friend WithEvents Status As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents CheckName As System.Windows.Forms.CheckBox
    Friend WithEvents ToTextButton As System.Windows.Forms.Button

End Class
