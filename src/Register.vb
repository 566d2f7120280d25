' Registration form that talks to a web endpoint, using the computer hash as the id. On creation
' it sends a check request and fills its fields from the JSON reply. SetControls then shows the
' status text and locks the name and email boxes once registered. The register button sends the
' typed name and email and refreshes the controls when a reply arrives. Network and parse errors
' are shown in a message box.
Imports System.Net

Public Class Register
    ''' <summary>
    ''' Base address; each request appends its query parameters to it.
    ''' </summary>
    Private WebPage As String
    Private ComputerHash As String

    Private IsRegistered As Boolean
    Private RegistryText As String
    Private UserName As String
    Private EmailAddress As String

    Public Sub New(ByVal ch As String, ByVal wp As String)
        InitializeComponent()
        Me.ComputerHash = ch
        Me.WebPage = wp
        Me.GetRegistrationInfo()
        Me.SetControls()
    End Sub

    Private Sub GetRegistrationInfo()
        Dim adr As String = Me.WebPage & "?request=check&cid=" & Me.ComputerHash

        ' These defaults stand if the request fails: not registered, blank status and email, and
        ' the signed-in user's name.
        Me.IsRegistered = False
        Me.RegistryText = ""
        Me.UserName = Environment.UserName
        Me.EmailAddress = ""

        Dim rc As WebResponse = Nothing
        Try
            Dim rq As HttpWebRequest = WebRequest.CreateHttp(adr)
            rq.UserAgent = "CluelessHelper.exe"
            rc = rq.GetResponse()
            Dim st As IO.Stream = rc.GetResponseStream
            Dim ec As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim sr As New IO.StreamReader(st, ec)
            Dim jsa As String = sr.ReadToEnd()
            sr.Close()
            Dim jsd As New Json.JsonDocument(jsa)
            ' A message key marks the computer as registered, while an error key only sets the
            ' status text; other keys are ignored. Each value is cast to a string node, so a
            ' non-string value throws into the Catch below.
            For Each kv In jsd.Root.Properties
                Select Case kv.Key
                    Case "message"
                        Me.RegistryText = CType(kv.Value, Json.JsonStringNode).Value
                        Me.IsRegistered = True
                    Case "error"
                        Me.RegistryText = CType(kv.Value, Json.JsonStringNode).Value
                    Case "email"
                        Me.EmailAddress = CType(kv.Value, Json.JsonStringNode).Value
                    Case "name"
                        Me.UserName = CType(kv.Value, Json.JsonStringNode).Value
                End Select
            Next
        Catch err As Exception
            ' The error is shown but not rethrown, so the form still opens with the defaults set
            ' above.
            MessageBox.Show(err.Message, "Web Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If rc IsNot Nothing Then
                rc.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both boxes, so the button's state follows every edit.
    ''' </summary>
    Private Sub TextUser_TextChanged(sender As Object, e As EventArgs) Handles TextUser.TextChanged, TextMail.TextChanged
        Me.ButtonRegister.Enabled = Me.CanRegister
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonRegister_Click(sender As Object, e As EventArgs) Handles ButtonRegister.Click
        Dim adr As String = Me.WebPage & "?request=register-clueless-helper"
        adr &= ("&cid=" & Me.ComputerHash)
        ' Name and email are escaped for the query string; the computer hash is appended as it is.
        adr &= ("&name=" & Uri.EscapeDataString(Me.TextUser.Text))
        adr &= ("&email=" & Uri.EscapeDataString(Me.TextMail.Text))

        Me.IsRegistered = False
        Me.RegistryText = ""
        ' The typed values are kept, so a reply without name or email keys still shows what the
        ' user entered.
        Me.UserName = Me.TextUser.Text
        Me.EmailAddress = Me.TextMail.Text

        Dim rc As WebResponse = Nothing
        Try
            Dim rq As HttpWebRequest = WebRequest.CreateHttp(adr)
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
                    Case "message"
                        Me.RegistryText = CType(kv.Value, Json.JsonStringNode).Value
                        Me.IsRegistered = True
                    Case "error"
                        Me.RegistryText = CType(kv.Value, Json.JsonStringNode).Value
                    Case "email"
                        Me.EmailAddress = CType(kv.Value, Json.JsonStringNode).Value
                    Case "name"
                        Me.UserName = CType(kv.Value, Json.JsonStringNode).Value
                End Select
            Next
        Catch err As Exception
            MessageBox.Show(err.Message, "Web Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Returning skips SetControls, so the controls keep showing what they showed before
            ' the click.
            Return
        Finally
            If rc IsNot Nothing Then
                rc.Close()
            End If
        End Try

        Me.SetControls()
    End Sub

    Private Sub SetControls()
        Me.LabelStatus.Text = Me.RegistryText
        Me.TextUser.Text = Me.UserName
        Me.TextMail.Text = Me.EmailAddress
        Me.TextUser.Enabled = Not Me.IsRegistered
        Me.TextMail.Enabled = Not Me.IsRegistered
        Me.ButtonRegister.Enabled = Me.CanRegister
        ' The second button reads Cancel while registering is possible and Close otherwise.
        If Me.ButtonRegister.Enabled Then
            Me.ButtonCancel.Text = "Cancel"
        Else
            Me.ButtonCancel.Text = "Close"
        End If
    End Sub

    Private Function CanRegister() As Boolean
        If Me.IsRegistered Then Return False
        If Me.TextUser.Text.Length < 2 Then Return False
        If Me.TextMail.Text.Length < 5 Then Return False

        Dim p As Integer = Me.TextMail.Text.IndexOf("@")
        If p < 1 Then Return False
        Dim q As Integer = Me.TextMail.Text.IndexOf(".", p + 1)
        ' IndexOf returns -1 when no dot follows the @, which is less than p.
        If q < p Then Return False
        If q = Me.TextMail.Text.Length - 1 Then Return False

        Return True
    End Function
End Class
