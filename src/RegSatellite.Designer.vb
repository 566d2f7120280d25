Partial Class RegSatellite
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TextKey As TextBox
    Friend WithEvents TextID As TextBox
    Friend WithEvents ButtonSave As Button
    Friend WithEvents ButtonCancel As Button
    Friend WithEvents SaveDlg As SaveFileDialog

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextKey = New System.Windows.Forms.TextBox()
        Me.TextID = New System.Windows.Forms.TextBox()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SaveDlg = New System.Windows.Forms.SaveFileDialog()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Computer's key:"
        '
        'TextKey
        '
        Me.TextKey.Location = New System.Drawing.Point(116, 12)
        Me.TextKey.Name = "TextKey"
        Me.TextKey.Size = New System.Drawing.Size(300, 20)
        Me.TextKey.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Use instead:"
        '
        'TextID
        '
        Me.TextID.Location = New System.Drawing.Point(116, 40)
        Me.TextID.Name = "TextID"
        Me.TextID.Size = New System.Drawing.Size(300, 20)
        Me.TextID.TabIndex = 3
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(108, 72)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(100, 24)
        Me.ButtonSave.TabIndex = 4
        Me.ButtonSave.Text = "Save..."
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(220, 72)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(100, 24)
        Me.ButtonCancel.TabIndex = 5
        Me.ButtonCancel.Text = "Cancel"
        '
        'SaveDlg
        '
        Me.SaveDlg.DefaultExt = "txt"
        Me.SaveDlg.FileName = "satellite.txt"
        Me.SaveDlg.Filter = "Satellite Files|*.txt"
        Me.SaveDlg.Title = "Save Satellite File"
        '
        'RegSatellite
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(430, 108)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.TextID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextKey)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegSatellite"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Make Satellite"
        Me.ResumeLayout(False)

    End Sub
End Class
