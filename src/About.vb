''' <summary>
''' Shows the program's name and version. OK only closes the form.
''' </summary>
Public Class About

    Public Sub New()
        InitializeComponent()
        Me.LabelVersion.Text = "Version " & Application.ProductVersion
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub
End Class
