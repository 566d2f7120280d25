''' <summary>
''' Form that shows the passed string and closes on Button1.
''' </summary>
Class RegKey

    Public Sub New(ByVal ch As String)
        InitializeComponent()
        TextBox1.Text = ch
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

End Class
