Partial Class Register
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TextUser As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents LabelStatus As Label
    Friend WithEvents TextMail As TextBox
    Friend WithEvents ButtonRegister As Button
    Friend WithEvents ButtonCancel As Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Register))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.TextUser = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextMail = New System.Windows.Forms.TextBox()
        Me.ButtonRegister = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Status:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Your name:"
        '
        'LabelStatus
        '
        Me.LabelStatus.Location = New System.Drawing.Point(104, 12)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(244, 40)
        Me.LabelStatus.TabIndex = 2
        Me.LabelStatus.Text = "Status"
        '
        'TextUser
        '
        Me.TextUser.Location = New System.Drawing.Point(104, 60)
        Me.TextUser.Name = "TextUser"
        Me.TextUser.Size = New System.Drawing.Size(184, 20)
        Me.TextUser.TabIndex = 3
        Me.TextUser.Text = "TextBox1"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "E-mail address:"
        '
        'TextMail
        '
        Me.TextMail.Location = New System.Drawing.Point(104, 84)
        Me.TextMail.Name = "TextMail"
        Me.TextMail.Size = New System.Drawing.Size(244, 20)
        Me.TextMail.TabIndex = 5
        Me.TextMail.Text = "TextBox1"
        '
        'ButtonRegister
        '
        Me.ButtonRegister.Location = New System.Drawing.Point(76, 116)
        Me.ButtonRegister.Name = "ButtonRegister"
        Me.ButtonRegister.Size = New System.Drawing.Size(100, 24)
        Me.ButtonRegister.TabIndex = 6
        Me.ButtonRegister.Text = "Register"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(188, 116)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(100, 24)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "Cancel"
        '
        'Register
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(362, 148)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonRegister)
        Me.Controls.Add(Me.TextMail)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextUser)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Register"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Register Clueless Helper"
        Me.ResumeLayout(False)

    End Sub
End Class
