''' <summary>
''' Makes satellite.txt for another computer: its key, the identifier to use there instead, and
''' Main.GetHash of the two joined, the three lines that Main.GetComputerHash checks.
''' </summary>
Public Class RegSatellite

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Shared Sub Save(ByVal fn As String, ByVal ck As String, ByVal id As String)
        Dim sw As New IO.StreamWriter(fn, False)
        sw.WriteLine(ck)
        sw.WriteLine(id)
        sw.WriteLine(Main.GetHash(ck & id))
        sw.Close()
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        If Me.SaveDlg.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        RegSatellite.Save(Me.SaveDlg.FileName, Me.TextKey.Text, Me.TextID.Text)
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
End Class
