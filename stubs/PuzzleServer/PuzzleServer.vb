' Stand-in for the puzzle publisher's server, which can't be reached here. It answers the
' requests that Clueless Helper sends, computing each reply from the puzzle files in puzzles/.
' Registration is a licence, so request=check and request=register-clueless-helper are always
' refused. Usage: PuzzleServer.exe PORT (listens on http://127.0.0.1:PORT/ until stopped).
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' One puzzle file: uid=, pubdate=, level= and hints= lines, then one line per grid, such as
''' "1=" plus 81 digits with 0 for an empty cell.
''' </summary>
Public Class PuzzleFile
    Public Format As String
    Public Fields As New Dictionary(Of String, String)
    Public Grids As New List(Of KeyValuePair(Of String, String))

    ''' <summary>
    ''' The format is the file name up to its first "-", as in clueless-2026-12-06.txt.
    ''' </summary>
    Public Sub New(ByVal fn As String)
        Format = Path.GetFileName(fn).Split("-"c)(0)
        For Each li As String In File.ReadAllLines(fn)
            Dim eq As Integer = li.IndexOf("="c)
            If eq < 1 Then Continue For
            Dim ky As String = li.Substring(0, eq)
            If Char.IsDigit(ky.Chars(0)) Then
                Grids.Add(New KeyValuePair(Of String, String)(ky, li.Substring(eq + 1)))
            Else
                Fields(ky) = li.Substring(eq + 1)
            End If
        Next
    End Sub
End Class

Public Class Server
    Private Listener As New HttpListener
    Private Puzzles As New List(Of PuzzleFile)

    Public Sub New(ByVal port As Integer, ByVal folder As String)
        For Each fn As String In Directory.GetFiles(folder, "*.txt")
            Puzzles.Add(New PuzzleFile(fn))
        Next
        ' Newest first, so the first match of a format is its latest puzzle.
        Puzzles.Sort(Function(a, b) String.CompareOrdinal(b.Fields("pubdate"), a.Fields("pubdate")))
        Listener.Prefixes.Add("http://127.0.0.1:" & port.ToString & "/")
    End Sub

    Public Sub Start()
        Listener.Start()
        Listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Public Sub [Stop]()
        Listener.Close()
    End Sub

    Private Sub Answer(ByVal ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ctx = Listener.EndGetContext(ar)
            Listener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception
            Return ' closed
        End Try
        Dim q = ctx.Request.QueryString
        Dim body As Byte() = Encoding.UTF8.GetBytes(Reply(q("request"), q("id")))
        ctx.Response.ContentType = "application/json; charset=utf-8"
        ctx.Response.ContentLength64 = body.Length
        ctx.Response.OutputStream.Write(body, 0, body.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>
    ''' The JSON text answering one request; id is Nothing unless the request names a puzzle.
    ''' </summary>
    Public Function Reply(ByVal request As String, ByVal id As String) As String
        If request Is Nothing Then Return Problem("No request")
        If request = "check" Or request = "register-clueless-helper" Then
            Return Problem("Registration is not available from this server")
        End If
        Dim dash As Integer = request.IndexOf("-"c)
        If dash < 0 Then Return Problem("Unknown request")
        Dim verb As String = request.Substring(0, dash)
        Dim fmt As String = request.Substring(dash + 1)
        If verb <> "get" And verb <> "catalog" Then Return Problem("Unknown request")
        Dim found As List(Of PuzzleFile) = Puzzles.FindAll(Function(p) p.Format = fmt)
        If found.Count = 0 Then Return Problem("Unknown puzzle format")
        If verb = "catalog" Then
            Dim ls As New List(Of String)
            For Each p As PuzzleFile In found
                ls.Add(Quote(p.Fields("uid")) & ": " & Quote(p.Fields("pubdate") & ", level " & p.Fields("level") & " (" & p.Fields("hints") & ")"))
            Next
            Return "{""puzzles"": {" & String.Join(", ", ls) & "}}"
        End If
        Dim pz As PuzzleFile = found(0)
        If id IsNot Nothing Then
            pz = found.Find(Function(p) p.Fields("uid") = id)
            If pz Is Nothing Then Return Problem("Unknown puzzle")
        End If
        Dim cells As New List(Of String)
        For Each gd In pz.Grids
            cells.Add(Quote(gd.Key) & ": " & Quote(gd.Value))
        Next
        Return "{""uid"": " & Quote(pz.Fields("uid")) & ", ""pubdate"": " & Quote(pz.Fields("pubdate")) &
            ", ""level"": " & pz.Fields("level") & ", ""hints"": " & Quote(pz.Fields("hints")) &
            ", ""cells"": {" & String.Join(", ", cells) & "}}"
    End Function

    Private Shared Function Problem(ByVal msg As String) As String
        Return "{""error"": " & Quote(msg) & "}"
    End Function

    Private Shared Function Quote(ByVal tx As String) As String
        Return """" & tx.Replace("\", "\\").Replace("""", "\""") & """"
    End Function
End Class

Module Program
    Sub Main(ByVal args As String())
        Dim port As Integer = Integer.Parse(args(0))
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "puzzles")
        Dim sv As New Server(port, folder)
        sv.Start()
        Console.WriteLine("Puzzle server stand-in on http://127.0.0.1:" & port.ToString & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
