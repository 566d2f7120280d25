' Holds a puzzle's grids with the current selection and move history, and reads and writes them as
' a line-based text file. SetFormat builds the grid array for a format and calls Reset, which
' clears play state and, once Loaded is set, reloads the grids. Open reads the header, givens and
' per-row pencil marks while appending every non-hash line to two running strings. The file's H=
' line must equal the SHA-1 of either string, one seeded with the caller's key and one with
' FreeHash, or the givens are wiped. Save writes the same layout, ending with the hash of the
' key-seeded text.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class Puzzle
    Public Event SelectedGridChanged()

    ''' <summary>
    ''' A file saved with this value as key passes Open's second hash check whatever key Open is
    ''' given; Save also leaves out the T= line for it.
    ''' </summary>
    Public Const FreeHash As String = "276Clueless30Helper48Sample691"
    Public Grids() As Grid
    ''' <summary>
    ''' Index 0 to 80 within the selected grid, row by row, as the Move methods wrap it.
    ''' </summary>
    Public SelectedCell As Integer
    Public SelectedDigit As Integer
    Public Format As PuzzleFormat
    Public GridMax As Integer
    Public Loaded As Boolean
    Public Saved As Boolean
    Public FileName As String
    Public Moves As New Moves

    Private nSelectedGridIndex As Integer
    Public Property SelectedGridIndex() As Integer
        Get
            Return Me.nSelectedGridIndex
        End Get
        Set(ByVal Value As Integer)
            ' Assigning the current value again neither resets the cell nor raises the event; -1
            ' stands for the overview.
            If Value <> Me.nSelectedGridIndex Then
                Me.nSelectedGridIndex = Value
                Me.SelectedCell = 0
                RaiseEvent SelectedGridChanged()
            End If
        End Set
    End Property
    Public ReadOnly Property ShowOverview() As Boolean
        Get
            Return (Me.nSelectedGridIndex < 0)
        End Get
    End Property
    Public ReadOnly Property ShowDetail() As Boolean
        Get
            Return (Me.nSelectedGridIndex >= 0)
        End Get
    End Property
    Public ReadOnly Property SelectedGrid() As Grid
        Get
            If Me.nSelectedGridIndex < 0 Then
                Return Nothing
            Else
                Return Me.Grids(Me.nSelectedGridIndex)
            End If
        End Get
    End Property

    Public OpenError As String
    Private HashSource As String, HashSource2 As String
    Private HashOK As Boolean

    Public Sub New(ByVal pf As PuzzleFormat)
        Me.SetFormat(pf, True)
    End Sub
    Public Sub SelectOverview()
        Me.SelectedGridIndex = -1
    End Sub
    Public Sub SelectNextGrid()
        ' Next and previous cycle through the grids plus the overview: past GridMax comes -1, and
        ' from -1 the next step is grid 0.
        If Me.nSelectedGridIndex = GridMax Then
            Me.SelectedGridIndex = -1
        Else
            Me.SelectedGridIndex += 1
        End If
    End Sub
    Public Sub SelectPreviousGrid()
        If Me.nSelectedGridIndex < 0 Then
            Me.SelectedGridIndex = Me.GridMax
        Else
            Me.SelectedGridIndex -= 1
        End If
    End Sub
    Public Sub SetFormat(ByVal pf As PuzzleFormat, ByVal nw As Boolean)
        ' Unless nw is True, picking the format already in use keeps the current puzzle.
        If nw = False And pf = Me.Format Then Return
        Me.Format = pf
        If pf = PuzzleFormat.Samurai Then
            Me.GridMax = 4
        Else
            Me.GridMax = 9
        End If
        ' ReDim gives GridMax+1 slots: 5 for Samurai (0 to 4) and 10 otherwise.
        ReDim Me.Grids(Me.GridMax)
        For n As Integer = 0 To Me.GridMax
            ' For Samurai, grid 2 is skipped here and built after grids 0, 1, 3 and 4.
            If Me.Format <> PuzzleFormat.Samurai Or n <> 2 Then Me.Grids(n) = New Grid(Me, n)
        Next
        If Me.Format = PuzzleFormat.Samurai Then
            Me.Grids(2) = New Grid(Me, 2)
        End If
        Me.SelectOverview()
        Me.SelectedDigit = 0
        Me.Loaded = False
        Me.Saved = False
        Me.Reset()
    End Sub
    Public Sub Reset()
        For Each it As Grid In Me.Grids
            it.Reset()
        Next
        ' Grid.Reload runs only after a file's givens have been read.
        If Me.Loaded Then
            For Each it As Grid In Me.Grids
                it.Reload()
            Next
        End If
        Me.SelectOverview()
        Me.SelectedDigit = 0
        Me.Moves.Clear()
    End Sub
    Public Sub MoveLeft()
        ' Moves wrap within the row or column of the 9x9 grid. Left from column 0 goes to column 8
        ' of the same row, so 18 becomes 26.
        If Me.SelectedCell Mod 9 = 0 Then
            Me.SelectedCell += 8
        Else
            Me.SelectedCell -= 1
        End If
    End Sub
    Public Sub MoveRight()
        Me.SelectedCell += 1
        If Me.SelectedCell Mod 9 = 0 Then
            Me.SelectedCell -= 9
        End If
    End Sub
    Public Sub MoveUp()
        ' Up from row 0 lands on row 8, so 4 becomes 76; MoveDown takes 76 back to 4 by
        ' subtracting 81.
        If Me.SelectedCell \ 9 = 0 Then
            Me.SelectedCell += 72
        Else
            Me.SelectedCell -= 9
        End If
    End Sub
    Public Sub MoveDown()
        Me.SelectedCell += 9
        If Me.SelectedCell \ 9 > 8 Then
            Me.SelectedCell -= 81
        End If
    End Sub

    Public Function Open(ByVal fn As String, ByVal ch As String, ByRef tm As Integer) As Boolean
        Me.HashSource = ch
        Me.HashSource2 = Puzzle.FreeHash
        Me.HashOK = False
        tm = 0
        Dim sr As New StreamReader(fn)
        Dim li As String = Me.ReadLine(sr)
        ' Anything but this exact first line rejects the file before the format is touched.
        If li <> "V=CLU1" Then
            sr.Close()
            Me.OpenError = "Not a valid Clueless file"
            Return False
        End If
        li = Me.ReadLine(sr)
        ' An unrecognised X= value leaves the current format and grids in place.
        Select Case li
            Case "X=0"
                Me.SetFormat(PuzzleFormat.Clueless, False)
            Case "X=1"
                Me.SetFormat(PuzzleFormat.Explosion, False)
            Case "X=2"
                Me.SetFormat(PuzzleFormat.Samurai, False)
        End Select
        li = Me.ReadLine(sr)
        Try
            While Not (li Is Nothing)
                If li.StartsWith("T") Then
                    ' The time value starts at index 2, as in T=123, and is handed back through
                    ' tm.
                    tm = Integer.Parse(li.Substring(2))
                End If
                Dim gi As Integer
                ' Only a single-digit grid number is read. In a line like G3=..., the 81 givens
                ' start at index 3, one character per cell.
                If li.StartsWith("G") And Not li.StartsWith("G10") Then
                    gi = Integer.Parse(li.Substring(1, 1)) - 1
                    For ci As Integer = 0 To 80
                        Me.Grids(gi).Cells(ci).GivenDigit = Integer.Parse(li.Substring(ci + 3, 1))
                    Next
                    ' Reset rebuilds play state from the givens once the last grid that Save writes is
                    ' read, so pencil-mark lines must come after this point or Reset discards them.
                    If gi = Me.GridMax - If(Me.Format = PuzzleFormat.Samurai, 0, 1) Then
                        Me.Loaded = True
                        Me.Reset()
                    End If
                End If
                Dim row As Integer, col As Integer
                ' Grid and row are one digit each, as in P2:5=...; from index 5 come
                ' space-separated tokens, one per column.
                If li.StartsWith("P") And Not li.StartsWith("P10") Then
                    gi = Integer.Parse(li.Substring(1, 1)) - 1
                    row = Integer.Parse(li.Substring(3, 1)) - 1
                    col = 0
                    For Each s As String In li.Substring(5).Split(" "c)
                        ' A one-character token is a placed digit. A longer token lists the open
                        ' candidates, so each digit 1 to 9 missing from it is eliminated; 137
                        ' eliminates 2, 4, 5, 6, 8 and 9.
                        If s.Length = 1 Then
                            Me.Grids(gi).Rows(row).Cells(col).Place(Integer.Parse(s))
                        Else
                            For d As Integer = 1 To 9
                                If s.IndexOf(d.ToString) < 0 Then
                                    Me.Grids(gi).Rows(row).Cells(col).Candidates(d - 1).Eliminated = True
                                End If
                            Next
                        End If
                        col += 1
                    Next
                End If
                li = Me.ReadLine(sr)
            End While
        Finally
            sr.Close()
        End Try
        ' HashOK is set only when ReadLine meets an H= line, so a file without one fails here.
        If Me.HashOK Then
            Me.Saved = True
            Me.FileName = fn
            Return True
        Else
            Me.OpenError = "Only public sample files and your own saved files can be opened on this computer"
            ' On failure every given is cleared and Reset runs, so none of the file's givens
            ' remain on the grids.
            For n As Integer = 0 To Me.GridMax
                For Each cl As Cell In Me.Grids(n).Cells
                    cl.GivenDigit = 0
                Next
            Next
            Me.Reset()
            Return False
        End If
    End Function

    Private Function ReadLine(ByVal sr As StreamReader) As String
        Dim dt As String = sr.ReadLine
        If Not (dt Is Nothing) Then
            ' The H= line is excluded from both strings; the key-seeded hash is tried first, then
            ' the FreeHash one.
            If dt.StartsWith("H=") Then
                Me.HashOK = (Me.GetHash(Me.HashSource) = dt.Substring(2))
                If Not Me.HashOK Then
                    Me.HashOK = (Me.GetHash(Me.HashSource2) = dt.Substring(2))
                End If
            Else
                ' Lines are appended without line breaks, matching how WriteLine builds the string
                ' on Save.
                Me.HashSource &= dt
                Me.HashSource2 &= dt
            End If
        End If
        Return dt
    End Function
    Private Sub WriteLine(ByVal dt As String, ByVal sw As StreamWriter)
        sw.WriteLine(dt)
        Me.HashSource &= dt
    End Sub

    Public Sub Save(ByVal fn As String, ByVal ch As String, ByVal tm As Integer)
        Me.HashSource = ch
        Dim free As Boolean = (ch = Puzzle.FreeHash)
        ' Other formats save grids 0 to GridMax-1 (G1 to G9); Samurai saves all five.
        Dim mx As Integer = Me.GridMax - 1
        If Me.Format = PuzzleFormat.Samurai Then mx = Me.GridMax
        Dim sw As New StreamWriter(fn, False)
        Me.WriteLine("V=CLU1", sw)
        Select Case Me.Format
            Case PuzzleFormat.Clueless
                Me.WriteLine("X=0", sw)
            Case PuzzleFormat.Explosion
                Me.WriteLine("X=1", sw)
            Case PuzzleFormat.Samurai
                Me.WriteLine("X=2", sw)
        End Select
        If Not free Then Me.WriteLine("T=" & tm.ToString, sw)
        For n As Integer = 0 To mx
            Me.WriteLine("G" & (n + 1).ToString & "=" & Me.Grids(n).Givens, sw)
        Next
        For n As Integer = 0 To mx
            For m As Integer = 0 To 8
                Me.WriteLine("P" & (n + 1).ToString & ":" & (m + 1).ToString & "=" & Me.Grids(n).GetPencilmarks(m), sw)
            Next
        Next
        ' Written straight to the stream, so the hash line is not part of its own hash.
        sw.WriteLine("H=" & Me.GetHash(Me.HashSource))
        sw.Close()
        Me.FileName = fn
        Me.Saved = True
    End Sub

    Private Function GetHash(ByVal hs As String) As String
        Dim byhs As Byte() = Encoding.UTF8.GetBytes(hs)
        Dim byhv As Byte() = New SHA1CryptoServiceProvider().ComputeHash(byhs)
        Dim s As String = ""
        For n As Integer = 0 To byhv.Length - 1
            ' Each byte becomes two uppercase hex digits, padded with 0, so 10 gives 0A and a
            ' SHA-1 hash gives 40 characters.
            Dim hx As String = byhv(n).ToString("X")
            If hx.Length = 1 Then
                s &= "0" & hx
            Else
                s &= hx
            End If
        Next
        Return s
    End Function

End Class
