''' <summary>
''' Lists one format's archive from the server. OK or a double-click closes with OK and the
''' chosen puzzle's uid in SelectedUID.
''' </summary>
Public Class Catalog
    Private WebPage As String
    Private ComputerHash As String
    Private UIDs As New List(Of String)

    Public SelectedUID As String

    Public Sub New(ByVal ch As String, ByVal wp As String, ByVal pf As PuzzleFormat)
        InitializeComponent()
        Me.ComputerHash = ch
        Me.WebPage = wp
        Me.Text = "Select " & pf.ToString & " From Archive"
        Me.GetCatalog(pf)
    End Sub

    ''' <summary>
    ''' The reply's "puzzles" object maps each uid to the text the list shows. An "error" key is
    ''' shown, and so is any failure, leaving the list empty.
    ''' </summary>
    Private Sub GetCatalog(ByVal pf As PuzzleFormat)
        Dim adr As String = Me.WebPage & "?request=catalog-" & pf.ToString.ToLower & "&cid=" & Me.ComputerHash

        Dim rc As System.Net.WebResponse = Nothing
        Try
            Dim rq As System.Net.HttpWebRequest = System.Net.WebRequest.CreateHttp(adr)
            rq.UserAgent = "CluelessHelper.exe"
            rc = rq.GetResponse()
            Dim st As IO.Stream = rc.GetResponseStream
            Dim ec As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim sr As New IO.StreamReader(st, ec)
            Dim jsa As String = sr.ReadToEnd()
            sr.Close()
            Dim jsd As New Json.JsonDocument(jsa)
            For Each kv In jsd.Root.Properties
                Select Case kv.Key
                    Case "puzzles"
                        For Each pz In CType(kv.Value, Json.JsonObjectNode).Properties
                            Me.UIDs.Add(pz.Key)
                            Me.ListPuzzles.Items.Add(CType(pz.Value, Json.JsonStringNode).Value)
                        Next
                    Case "error"
                        MessageBox.Show(CType(kv.Value, Json.JsonStringNode).Value, "Error Returned by puzzles.example", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
            Next
        Catch err As Exception
            MessageBox.Show(err.Message, "Web Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If rc IsNot Nothing Then
                rc.Close()
            End If
        End Try
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click, ListPuzzles.DoubleClick
        If Me.ListPuzzles.SelectedIndex < 0 Then Exit Sub
        Me.SelectedUID = Me.UIDs(Me.ListPuzzles.SelectedIndex)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
End Class
