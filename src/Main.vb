' Runs the window for solving puzzles made of nine-by-nine grids in three formats: Clueless,
' Explosion and Samurai. All of them share one Puzzle object. A puzzle comes in by clipboard
' paste, by opening a file, or by a server request that carries a SHA1-derived computer id. Each
' route sets the format first, fills in the given digits, then calls SetLoaded and Puzzle.Reset
' and repaints. Mouse and key handlers change the selected grid, cell and digit, record moves
' through Puzzle.Moves, and refresh only the painted boxes that depend on the change. A stopwatch
' kept in TimerOffset and StartTick is paused before saves, dialogs and minimizing.
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' The form owns the single Puzzle instance, and every handler reads or writes its selection state.
''' No box keeps its own copy of that state, which is why each change is followed by explicit
''' Refresh calls on the boxes that draw it.
''' </summary>
Friend Class Main
    ''' <summary>
    ''' The puzzle server; the setting CLUELESS_WEBPAGE, where the environment gives it, points it elsewhere.
    ''' </summary>
    Private WebPage As String = If(Environment.GetEnvironmentVariable("CLUELESS_WEBPAGE"), "https://www.puzzles.example/clueless_helper_server.php")
    ''' <summary>
    ''' Forty uppercase hex characters set once in the constructor, possibly replaced by a satellite
    ''' file's value. It is sent to the server, passed to the registration and catalog dialogs, and
    ''' handed to Puzzle.Open and Puzzle.Save.
    ''' </summary>
    Private ComputerHash As String
    Private Puzzle As Puzzle
    Private BigFont As New Font("Arial", 18, FontStyle.Bold)
    Private BtnFont As New Font("Arial", 12, FontStyle.Bold)
    Private TinyFont As New Font("Courier New", 10)
    ''' <summary>
    ''' One-pixel box lines in the overview.
    ''' </summary>
    Private pb1 As New Pen(Color.DarkBlue)
    ''' <summary>
    ''' Two pixels wide (set in the constructor): used for overview grid borders and for the box
    ''' lines in the detail grid.
    ''' </summary>
    Private pb2 As New Pen(Color.DarkBlue)
    ''' <summary>
    ''' Three pixels wide, used for the outer border of the detail grid.
    ''' </summary>
    Private pb3 As New Pen(Color.DarkBlue)
    ''' <summary>
    ''' Drawn dashed around the selected cell in the detail grid.
    ''' </summary>
    Private ps As New Pen(Color.Red)
    ''' <summary>
    ''' Thin lines between cells in both grid views.
    ''' </summary>
    Private cb1 As New Pen(Color.Silver)
    ''' <summary>
    ''' Highlights a cell that still allows the selected digit; fb2 is the same highlight for shared
    ''' cells.
    ''' </summary>
    Private fb1 As New SolidBrush(Color.FromArgb(186, 241, 180))
    Private fb2 As New SolidBrush(Color.FromArgb(175, 228, 190))
    ''' <summary>
    ''' Light blue fill that marks shared cells and the central-grid button.
    ''' </summary>
    Private cb As New SolidBrush(Color.FromArgb(220, 238, 255))
    ''' <summary>
    ''' Milliseconds already counted while the stopwatch was stopped.
    ''' </summary>
    Private TimerOffset As Integer
    ''' <summary>
    ''' Environment.TickCount when the current run began; it is 0 whenever the stopwatch is stopped.
    ''' </summary>
    Private StartTick As Integer

    Public Sub New()
        MyBase.New
        ' This call is required by the Windows Form Designer.
        InitializeComponent
        '
        ' Add any initialization after the InitializeComponent() call
        '
        Call GetComputerHash
        ' A Clueless puzzle is created as the starting format. Paste, open and download each
        ' switch the format before loading.
        Puzzle = New Puzzle(PuzzleFormat.Clueless)
        ' A pen built from a colour alone is one pixel wide, so the thicker widths and the dashed
        ' style are set here.
        pb2.Width = 2
        pb3.Width = 3
        ps.DashStyle = DashStyle.Dash
    End Sub

    ''' <summary>
    ''' Reads a puzzle from clipboard text into the grids of the format that the calling menu has
    ''' already set. Any character that is not a digit or a letter a–i (either case) is ignored as a
    ''' separator.
    ''' </summary>
    Private Sub PasteFromClipboard()
        Dim cbd As IDataObject = Clipboard.GetDataObject
        Dim count As Integer
        If cbd.GetDataPresent("System.String", True) = False Then
            MessageBox.Show("No string on clipboard", "Paste Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim clip As String = Convert.ToString(cbd.GetData("System.String", True))
        ' First pass counts the cell characters only. A valid paste has 729 (9 grids of 81 cells)
        ' or 405 (5 grids of 81 cells).
        count = 0
        For Each chr As Char In clip
            If Char.IsDigit(chr) Then
               count += 1
            ElseIf "abcdefghiABCDEFGHI".IndexOf(chr) >= 0 Then
               count += 1
            End If
        Next chr
        If count <> 729 AndAlso count <> 405 Then
            MessageBox.Show("No Clueless or Samurai data on clipboard", "Paste Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Second pass fills cells in order. The running count maps to a grid and a cell; for
        ' example, character 100 gives grid 100 \ 81 = 1 and cell 100 Mod 81 = 19.
        count = 0
        For Each chr As Char In clip
            If Char.IsDigit(chr) Then
                Dim gi As Integer = count \ 81
                Dim ci As Integer = count Mod 81
                ' A digit becomes a given. The digit 0 is passed as 0, the same value a letter
                ' gives.
                Puzzle.Grids(gi).Cells(ci).SetGiven(Integer.Parse(chr.ToString))
                count += 1
            ElseIf "abcdefghiABCDEFGHI".IndexOf(chr) >= 0 Then
                Dim gi As Integer = count \ 81
                Dim ci As Integer = count Mod 81
                ' A letter marks an empty cell, so the alphabet form and the digit form fill the
                ' same positions.
                Puzzle.Grids(gi).Cells(ci).SetGiven(0)
                count += 1
            End If
        Next chr
        ' The grids are filled before Reset is called, so Reset starts from these givens. The
        ' timer starts from zero.
        Call SetLoaded(True)
        Puzzle.Reset()
        MenuCopyMarks.Enabled = False
        Call ResetTimer(0)
        PuzzleBox.Refresh()
        DigitBox.Refresh()
        GridBox.Refresh()
        ' Samurai has no central grid, so its selector button is hidden.
        If Puzzle.Format = PuzzleFormat.Samurai Then
            CentralBox.Visible = False
        Else
            CentralBox.Visible = True
            CentralBox.Refresh()
        End If
        CandidateBox.Refresh()
        MenuUndo.Enabled = False
    End Sub

    ''' <summary>
    ''' Adds the running stretch to TimerOffset and stops the stopwatch. For example, StartTick 5000
    ''' and TickCount 65000 add 60000 ms. Nothing happens if the stopwatch is already stopped.
    ''' </summary>
    Private Sub PauseTimer()
        If Timer1.Enabled Then
            Timer1.Enabled = False
            TimerOffset += Environment.TickCount - StartTick
            StartTick = 0
            TimerBox.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Sets the elapsed time to tm milliseconds and leaves the stopwatch stopped. The user must
    ''' click the timer box to start it.
    ''' </summary>
    Private Sub ResetTimer(ByVal tm As Integer)
        TimerOffset = tm
        StartTick = 0
        Timer1.Enabled = False
        TimerBox.Refresh()
    End Sub

    ''' <summary>
    ''' Enables or disables the menu items that need a puzzle. Copy Marks is disabled in both cases,
    ''' because it also depends on a single grid being selected.
    ''' </summary>
    Private Sub SetLoaded(ByVal ld As Boolean)
        Puzzle.Loaded = ld
        MenuSave.Enabled = ld
        MenuSaveAs.Enabled = ld
        MenuCopy.Enabled = ld
        MenuCopyMarks.Enabled = False
        MenuShowAll.Enabled = ld
        MenuRestart.Enabled = ld
    End Sub

    ''' <summary>
    ''' When a grid is selected, this sets the index to -1 and the cell to 0. The Samurai button
    ''' handler sets these same values for clicks outside the five grid buttons.
    ''' </summary>
    Private Sub MenuShowAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuShowAll.Click
        If Puzzle.SelectedGridIndex < 0 Then
            Exit Sub
        Else
            Puzzle.SelectedGridIndex = -1
            Puzzle.SelectedCell = 0
            PuzzleBox.Refresh()
            GridBox.Refresh()
            CandidateBox.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Copies the 81 digits of the grid that shares cells with the others: grid 9 for Clueless and
    ''' Explosion, grid 2 for Samurai. This happens only when every cell has a digit; otherwise it
    ''' warns and copies nothing.
    ''' </summary>
    Private Sub MenuCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCopy.Click
        Dim cp As String = String.Empty
        Dim gi As Integer = 9
        If Puzzle.Format = PuzzleFormat.Samurai Then
            gi = 2
        End If
        For Each cg As Cell In Puzzle.Grids(gi).Cells
            If cg.Digit = 0 Then
                MessageBox.Show("Clueless puzzle is not completely solved", "Copy Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                cp &= cg.Digit.ToString
            End If
        Next
        Clipboard.SetDataObject(cp, True)
    End Sub

    ''' <summary>
    ''' Reset clears the moves back to the givens, so the undo list and the timer are cleared with
    ''' it.
    ''' </summary>
    Private Sub MenuRestart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRestart.Click
        Puzzle.Reset()
        PuzzleBox.Refresh()
        DigitBox.Refresh()
        GridBox.Refresh()
        CandidateBox.Refresh()
        Call ResetTimer(0)
        MenuCopyMarks.Enabled = False
        MenuUndo.Enabled = False
    End Sub

    ''' <summary>
    ''' Stops the stopwatch before the form closes.
    ''' </summary>
    Private Sub MenuExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExit.Click
        Call ResetTimer(0)
        Close()
    End Sub

    ''' <summary>
    ''' The selector is a 48×48 area of 16-pixel slots. Samurai fills only the four corners and the
    ''' middle with grids 0–4. The other formats fill all nine slots in row order.
    ''' </summary>
    Private Sub PuzzleBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles PuzzleBox.Paint
        Dim sp As New Pen(Drawing.Color.Red)
        Dim gr As Graphics = e.Graphics
        sp.DashStyle = DashStyle.Dash
        If Puzzle.Format = PuzzleFormat.Samurai Then
            Call PaintPuzzleButton(gr, 0, 0, 0, sp)
            Call PaintPuzzleButton(gr, 32, 0, 1, sp)
            Call PaintPuzzleButton(gr, 16, 16, 2, sp)
            Call PaintPuzzleButton(gr, 0, 32, 3, sp)
            Call PaintPuzzleButton(gr, 32, 32, 4, sp)
        Else
            For i As Integer = 0 To 8
                Dim kx As Integer = (i Mod 3) * 16
                Dim ky As Integer = (i \ 3) * 16
                Call PaintPuzzleButton(gr, kx, ky, i, sp)
            Next i
        End If
        ' When the overview is shown, a dashed frame goes around the whole selector, since no
        ' single grid is highlighted.
        If Puzzle.ShowOverview Then
            e.Graphics.DrawRectangle(sp, 0, 0, 48, 48)
        End If
        sp.Dispose()
    End Sub

    ''' <summary>
    ''' Fills a 14-pixel square inset by one pixel in its 16-pixel slot. A dashed red border marks
    ''' the selected grid; others get the system dark border.
    ''' </summary>
    Private Sub PaintPuzzleButton(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal sx As Integer, ByVal sp As Pen)
        g.FillRectangle(Brushes.Ivory, x + 1, y + 1, 14, 14)
        If Puzzle.SelectedGridIndex = sx Then
            g.DrawRectangle(sp, x + 1, y + 1, 14, 14)
        Else
            g.DrawRectangle(SystemPens.ControlDark, x + 1, y + 1, 14, 14)
        End If
    End Sub

    ''' <summary>
    ''' Draws the single button for grid 9. It is highlighted when that grid is selected.
    ''' </summary>
    Private Sub CentralBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles CentralBox.Paint
        Dim sp As New Pen(Drawing.Color.Red)
        Dim gr As Graphics = e.Graphics
        sp.DashStyle = DashStyle.Dash
        gr.FillRectangle(cb, 1, 1, 14, 14)
        If Puzzle.SelectedGridIndex = 9 Then
            gr.DrawRectangle(sp, 1, 1, 14, 14)
        Else
            gr.DrawRectangle(SystemPens.ControlDark, 1, 1, 14, 14)
        End If
        sp.Dispose()
    End Sub

    ''' <summary>
    ''' Selects grid 9 and its first cell. Copy Marks is enabled even if grid 9 was already
    ''' selected.
    ''' </summary>
    Private Sub CentralBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CentralBox.MouseDown
        If Puzzle.SelectedGridIndex <> 9 Then
            Puzzle.SelectedGridIndex = 9
            Puzzle.SelectedCell = 0
            PuzzleBox.Refresh()
            CentralBox.Refresh()
            GridBox.Refresh()
            CandidateBox.Refresh()
        End If
        MenuCopyMarks.Enabled = True
    End Sub

    ''' <summary>
    ''' Turns the click into a 3×3 slot number. For example, (20, 20) gives kx 1, ky 1 and kn 4.
    ''' </summary>
    Private Sub PuzzleBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PuzzleBox.MouseDown
        Dim kx As Integer = e.X \ 16
        Dim ky As Integer = e.Y \ 16
        Dim kn As Integer = ky * 3 + kx
        If Puzzle.Format = PuzzleFormat.Samurai Then
            ' Even slots are the Samurai grids, and kn \ 2 turns slot 4 into grid 2. Any other
            ' slot sets the index to -1.
            Select Case kn
                Case 0, 2, 4, 6, 8
                    If Puzzle.SelectedGridIndex <> kn \ 2 Then
                        Puzzle.SelectedGridIndex = kn \ 2
                        Puzzle.SelectedCell = 0
                        PuzzleBox.Refresh()
                        GridBox.Refresh()
                        CandidateBox.Refresh()
                    End If
                Case Else
                    If Puzzle.SelectedGridIndex >= 0 Then
                        Puzzle.SelectedGridIndex = -1
                        Puzzle.SelectedCell = 0
                        PuzzleBox.Refresh()
                        GridBox.Refresh()
                        CandidateBox.Refresh()
                    End If
            End Select
        Else
            ' Slots beyond 8 (clicks past 48 pixels) match no case and change nothing.
            Select Case kn
                Case 0 To 8
                    If Puzzle.SelectedGridIndex <> kn Then
                        Puzzle.SelectedGridIndex = kn
                        Puzzle.SelectedCell = 0
                        PuzzleBox.Refresh()
                        GridBox.Refresh()
                        CandidateBox.Refresh()
                        CentralBox.Refresh()
                    End If
            End Select
        End If
        MenuCopyMarks.Enabled = Not Puzzle.ShowOverview
    End Sub

    ''' <summary>
    ''' Ten buttons, 22 pixels wide, for digits 0–9. Digit 0 turns the candidate highlight off,
    ''' since the painters highlight only when SelectedDigit &gt; 0.
    ''' </summary>
    Private Sub DigitBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles DigitBox.Paint
        For i As Integer = 0 To 9
            Call PaintDigitButton(e.Graphics, i * 22, CStr(i), i)
        Next i
    End Sub

    Private Sub PaintDigitButton(ByVal g As Graphics, ByVal x As Integer, ByVal c As String, ByVal n As Integer)
        If Puzzle.SelectedDigit = n Then
            ControlPaint.DrawBorder3D(g, x, 0, 22, 22, Border3DStyle.SunkenOuter, Border3DSide.All)
            g.FillRectangle(SystemBrushes.ControlLight, x + 1, 1, 20, 20)
            g.DrawString(c, BtnFont, Brushes.Black, x + 4, 3)
        Else
            ControlPaint.DrawBorder3D(g, x, 0, 22, 22, Border3DStyle.RaisedInner, Border3DSide.All)
            g.DrawString(c, BtnFont, Brushes.Black, x + 3, 2)
        End If
    End Sub

    ''' <summary>
    ''' The button is found by integer division; for example, x 50 gives 50 \ 22 = 2. Only the digit
    ''' bar and the grid are repainted, because only they show the selected digit.
    ''' </summary>
    Private Sub DigitBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DigitBox.MouseDown
        Dim kn As Integer = e.X \ 22
        If Puzzle.SelectedDigit = kn Then Exit Sub
        Puzzle.SelectedDigit = kn
        DigitBox.Refresh()
        GridBox.Refresh()
    End Sub

    ''' <summary>
    ''' Nine 22-pixel buttons on a 24-pixel pitch, for digits 1–9. Index n is the digit minus one,
    ''' the same zero-based index used by Cell.Candidates.
    ''' </summary>
    Private Sub CandidateBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles CandidateBox.Paint
        For i As Integer = 1 To 9
            Call PaintCandidate(e.Graphics, (i - 1) * 24, i.ToString, i - 1)
        Next i
    End Sub

    Private Sub PaintCandidate(ByVal g As Graphics, ByVal x As Integer, ByVal c As String, ByVal n As Integer)
        ' In the overview no cell is selected, so the bar is left blank.
        If Puzzle.ShowOverview Then Exit Sub
        ControlPaint.DrawBorder3D(g, x, 0, 22, 22, Border3DStyle.SunkenOuter, Border3DSide.All)
        ' A filled cell shows only its own digit, on white. Every other button is greyed with no
        ' digit.
        If Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell).Digit > 0 Then
            If Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell).Digit = n + 1 Then
                g.FillRectangle(SystemBrushes.Window, x + 1, 1, 20, 20)
                g.DrawString(c, BtnFont, Brushes.DarkBlue, x + 4, 2)
            Else
                g.FillRectangle(SystemBrushes.Control, x + 1, 1, 20, 20)
            End If
        ElseIf Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell).Candidates(n).Eliminated Then
            g.FillRectangle(SystemBrushes.ControlLight, x + 1, 1, 20, 20)
            g.DrawString(c, BtnFont, SystemBrushes.ControlDark, x + 4, 2)
        Else
            g.FillRectangle(SystemBrushes.Window, x + 1, 1, 20, 20)
            g.DrawString(c, BtnFont, Brushes.Black, x + 4, 2)
        End If
    End Sub

    ''' <summary>
    ''' The clicked candidate is x \ 24 + 1; for example, x 50 gives 3. The two-pixel gap after a
    ''' button counts as that button. Filled cells are ignored.
    ''' </summary>
    Private Sub CandidateBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CandidateBox.MouseDown
        If Puzzle.ShowOverview Then Exit Sub
        If Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell).Digit > 0 Then Exit Sub
        Dim kn As Integer = e.X \ 24 + 1
        Dim cp As Cell = Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell)
        ' The toggle is recorded as an undoable move only when the cell allows it.
        If cp.CanToggle(kn) = False Then Exit Sub
        Puzzle.Moves.Add(cp, kn, True)
        MenuUndo.Enabled = True
        GridBox.Refresh()
        CandidateBox.Refresh()
    End Sub

    ''' <summary>
    ''' One handler serves both views: the overview of all grids, or the detail of the selected
    ''' grid.
    ''' </summary>
    Private Sub GridBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles GridBox.Paint
        If Puzzle.ShowOverview Then
            Call PaintPuzzle(e.Graphics)
        Else
            Call PaintGrid(e.Graphics, Puzzle.SelectedGrid)
        End If
    End Sub

    ''' <summary>
    ''' Draws every grid in small form on a 142-pixel pitch with 15-pixel cells. Samurai uses gx 4
    ''' and ix = 2i, so its five grids land in slots 0, 2, 4, 6 and 8. For example, grid 1 goes to
    ''' slot 2, at xo 285 and yo 1. The other formats draw grids 0–8 only.
    ''' </summary>
    Private Sub PaintPuzzle(ByVal g As Graphics)
        Dim gx As Integer = 8
        Dim gd As Grid
        If Puzzle.Format = PuzzleFormat.Samurai Then
            gx = 4
        End If
        For i As Integer = 0 To gx
            Dim ix As Integer = i
            If Puzzle.Format = PuzzleFormat.Samurai Then
                ix = 2 * i
            End If
            gd = Puzzle.Grids(i)
            Dim yo As Integer = (ix \ 3) * 142 + 1
            Dim xo As Integer = (ix Mod 3) * 142 + 1
            g.DrawRectangle(pb2, xo, yo, 136, 136)
            g.FillRectangle(Brushes.Ivory, xo + 1, yo + 1, 134, 134)
            g.DrawLine(cb1, xo + 15, yo + 1, xo + 15, yo + 134)
            g.DrawLine(cb1, xo + 30, yo + 1, xo + 30, yo + 134)
            g.DrawLine(cb1, xo + 60, yo + 1, xo + 60, yo + 134)
            g.DrawLine(cb1, xo + 75, yo + 1, xo + 75, yo + 134)
            g.DrawLine(cb1, xo + 105, yo + 1, xo + 105, yo + 134)
            g.DrawLine(cb1, xo + 120, yo + 1, xo + 120, yo + 134)
            g.DrawLine(cb1, xo + 1, yo + 15, xo + 134, yo + 15)
            g.DrawLine(cb1, xo + 1, yo + 30, xo + 134, yo + 30)
            g.DrawLine(cb1, xo + 1, yo + 60, xo + 134, yo + 60)
            g.DrawLine(cb1, xo + 1, yo + 75, xo + 134, yo + 75)
            g.DrawLine(cb1, xo + 1, yo + 105, xo + 134, yo + 105)
            g.DrawLine(cb1, xo + 1, yo + 120, xo + 134, yo + 120)
            g.DrawLine(pb1, xo + 1, yo + 45, xo + 134, yo + 45)
            g.DrawLine(pb1, xo + 1, yo + 90, xo + 134, yo + 90)
            g.DrawLine(pb1, xo + 45, yo + 1, xo + 45, yo + 134)
            g.DrawLine(pb1, xo + 90, yo + 1, xo + 90, yo + 134)
            Dim ci As Cell
            Dim cx, cy As Integer
            For n As Integer = 0 To 80
                ci = gd.Cells(n)
                cx = xo + (n Mod 9) * 15
                cy = yo + (n \ 9) * 15
                ' Shared cells are tinted first. A candidate highlight painted afterward covers
                ' the tint with its own shared colour, fb2.
                If ci.IsShared Then g.FillRectangle(cb, cx + 1, cy + 1, 14, 14)
                If Puzzle.SelectedDigit > 0 Then
                    ' A cell is highlighted while the selected digit is still a candidate there.
                    If ci.Candidates(Puzzle.SelectedDigit - 1).Eliminated = False Then
                        If ci.IsShared Then
                            g.FillRectangle(fb2, cx + 1, cy + 1, 14, 14)
                        Else
                            g.FillRectangle(fb1, cx + 1, cy + 1, 14, 14)
                        End If
                    End If
                End If
                If ci.Digit > 0 Then
                    g.DrawString(ci.Digit.ToString, TinyFont, Brushes.DarkBlue, cx + 2, cy)
                End If
            Next n
        Next i
    End Sub

    ''' <summary>
    ''' Draws the selected grid with 46-pixel cells. Each 3×3 box adds one extra pixel to leave room
    ''' for the two-pixel box lines. GridBox_MouseDown repeats this geometry, so the two must change
    ''' together.
    ''' </summary>
    Private Sub PaintGrid(ByVal g As Graphics, ByVal gd As Grid)
        g.DrawRectangle(pb3, 1, 1, 418, 418)
        g.FillRectangle(Brushes.Ivory, 3, 3, 415, 415)
        g.DrawLine(cb1, 3, 48, 417, 48)
        g.DrawLine(cb1, 3, 94, 417, 94)
        g.DrawLine(cb1, 48, 3, 48, 417)
        g.DrawLine(cb1, 94, 3, 94, 417)
        g.DrawLine(cb1, 3, 187, 417, 187)
        g.DrawLine(cb1, 3, 233, 417, 233)
        g.DrawLine(cb1, 187, 3, 187, 417)
        g.DrawLine(cb1, 233, 3, 233, 417)
        g.DrawLine(cb1, 3, 326, 417, 326)
        g.DrawLine(cb1, 3, 372, 417, 372)
        g.DrawLine(cb1, 326, 3, 326, 417)
        g.DrawLine(cb1, 372, 3, 372, 417)
        g.DrawLine(pb2, 3, 141, 418, 141)
        g.DrawLine(pb2, 3, 280, 418, 280)
        g.DrawLine(pb2, 141, 3, 141, 418)
        g.DrawLine(pb2, 280, 3, 280, 418)
        Dim ci As Cell
        Dim cx, cy, yo, xo As Integer
        Dim ix, iy As Integer
        For n As Integer = 0 To 80
            ci = gd.Cells(n)
            ix = n Mod 9
            iy = n \ 9
            ' For example, column 4 gives xo = 1 + 3 = 4 and cx = 4 + 184 = 188.
            xo = (ix \ 3) + 3
            yo = (iy \ 3) + 3
            cx = xo + ix * 46
            cy = yo + iy * 46
            If ci.IsShared Then g.FillRectangle(cb, cx, cy, 45, 45)
            If Puzzle.SelectedDigit > 0 Then
                If ci.Candidates(Puzzle.SelectedDigit - 1).Eliminated = False Then
                    If ci.IsShared Then
                        g.FillRectangle(fb2, cx, cy, 45, 45)
                    Else
                        g.FillRectangle(fb1, cx, cy, 45, 45)
                    End If
                End If
            End If
            ' The dashed selection rectangle is one pixel smaller than the 45-pixel fill so that
            ' it stays inside the cell.
            If Puzzle.SelectedCell = n Then g.DrawRectangle(ps, cx, cy, 44, 44)
            If ci.Digit > 0 Then
                g.DrawString(ci.Digit.ToString, BigFont, Brushes.DarkBlue, cx + 12, cy + 8)
            Else
                For Each ch As Candidate In ci.Candidates
                    If ch.Eliminated = False Then
                        ' Candidates are placed in a 3×3 pattern of 14-pixel steps. For example,
                        ' digit 5 sits at column 1, row 1: cx + 16, cy + 15.
                        xo = cx + 2 + ((ch.Digit - 1) Mod 3) * 14
                        yo = cy + 1 + ((ch.Digit - 1) \ 3) * 14
                        g.DrawString(ch.Digit.ToString, TinyFont, Brushes.SlateGray, xo, yo)
                    End If
                Next
            End If
        Next n
    End Sub

    ''' <summary>
    ''' Handles keyboard input before the focused control sees it. Matched keys return True so they
    ''' are not processed again. Exceptions from any action are shown in a message box, and the key
    ''' still counts as handled.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim cp As Cell

        Try
            Select Case keyData
                Case Keys.Left
                    ' Arrow keys move the selected cell only in the detail view.
                    If Puzzle.ShowOverview Then Exit Select
                    Puzzle.MoveLeft()
                    GridBox.Refresh()
                    CandidateBox.Refresh()

                Case Keys.Right
                    If Puzzle.ShowOverview Then Exit Select
                    Puzzle.MoveRight()
                    GridBox.Refresh()
                    CandidateBox.Refresh()

                Case Keys.Up
                    If Puzzle.ShowOverview Then Exit Select
                    Puzzle.MoveUp()
                    GridBox.Refresh()
                    CandidateBox.Refresh()

                Case Keys.Down
                    If Puzzle.ShowOverview Then Exit Select
                    Puzzle.MoveDown()
                    GridBox.Refresh()
                    CandidateBox.Refresh()

                Case Keys.Home
                    ' Home switches to the overview. Copy Marks is disabled because no single grid
                    ' is selected.
                    Puzzle.SelectOverview()
                    GridBox.Refresh()
                    PuzzleBox.Refresh()
                    If Puzzle.Format <> PuzzleFormat.Samurai Then CentralBox.Refresh()
                    CandidateBox.Refresh()
                    MenuCopyMarks.Enabled = False

                Case Keys.End
                    ' End selects the last grid index that Puzzle reports.
                    Puzzle.SelectedGridIndex = Puzzle.GridMax
                    GridBox.Refresh()
                    PuzzleBox.Refresh()
                    If Puzzle.Format <> PuzzleFormat.Samurai Then CentralBox.Refresh()
                    CandidateBox.Refresh()
                    MenuCopyMarks.Enabled = True

                Case Keys.PageDown
                    Puzzle.SelectNextGrid()
                    GridBox.Refresh()
                    PuzzleBox.Refresh()
                    If Puzzle.Format <> PuzzleFormat.Samurai Then CentralBox.Refresh()
                    CandidateBox.Refresh()
                    ' Paging may land on the overview, so Copy Marks follows ShowDetail.
                    MenuCopyMarks.Enabled = Puzzle.ShowDetail

                Case Keys.PageUp
                    Puzzle.SelectPreviousGrid()
                    GridBox.Refresh()
                    PuzzleBox.Refresh()
                    If Puzzle.Format <> PuzzleFormat.Samurai Then CentralBox.Refresh()
                    CandidateBox.Refresh()
                    MenuCopyMarks.Enabled = Puzzle.ShowDetail

                Case Keys.OemComma
                    ' Comma and period step the selected digit through 0–9 with wraparound: 0 goes
                    ' down to 9 and 9 goes up to 0.
                    Puzzle.SelectedDigit -= 1
                    If Puzzle.SelectedDigit < 0 Then Puzzle.SelectedDigit = 9
                    GridBox.Refresh()
                    DigitBox.Refresh()

                Case Keys.OemPeriod
                    Puzzle.SelectedDigit += 1
                    If Puzzle.SelectedDigit > 9 Then Puzzle.SelectedDigit = 0
                    GridBox.Refresh()
                    DigitBox.Refresh()

                Case Keys.Space
                    ' Space toggles the selected digit as a candidate of the selected cell. It
                    ' works only in the detail view, with a digit selected, and when the cell
                    ' allows the toggle.
                    If Puzzle.ShowDetail And Puzzle.SelectedDigit > 0 Then
                        cp = Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell)
                        If cp.CanToggle(Puzzle.SelectedDigit) Then
                            Puzzle.Moves.Add(cp, Puzzle.SelectedDigit, True)
                            MenuUndo.Enabled = True
                            GridBox.Refresh()
                            CandidateBox.Refresh()
                        End If
                    End If

                Case Keys.D1, Keys.NumPad1
                    Call NumberKeyPressed(1, False)

                Case Keys.D2, Keys.NumPad2
                    Call NumberKeyPressed(2, False)

                Case Keys.D3, Keys.NumPad3
                    Call NumberKeyPressed(3, False)

                Case Keys.D4, Keys.NumPad4
                    Call NumberKeyPressed(4, False)

                Case Keys.D5, Keys.NumPad5
                    Call NumberKeyPressed(5, False)

                Case Keys.D6, Keys.NumPad6
                    Call NumberKeyPressed(6, False)

                Case Keys.D7, Keys.NumPad7
                    Call NumberKeyPressed(7, False)

                Case Keys.D8, Keys.NumPad8
                    Call NumberKeyPressed(8, False)

                Case Keys.D9, Keys.NumPad9
                    Call NumberKeyPressed(9, False)

                ' Keys values combine modifiers with Or, so a Ctrl+digit arrives as a distinct
                ' value and is matched separately from the plain digit.
                Case Keys.D1 Or Keys.Control, Keys.NumPad1 Or Keys.Control
                    Call NumberKeyPressed(1, True)

                Case Keys.D2 Or Keys.Control, Keys.NumPad2 Or Keys.Control
                    Call NumberKeyPressed(2, True)

                Case Keys.D3 Or Keys.Control, Keys.NumPad3 Or Keys.Control
                    Call NumberKeyPressed(3, True)

                Case Keys.D4 Or Keys.Control, Keys.NumPad4 Or Keys.Control
                    Call NumberKeyPressed(4, True)

                Case Keys.D5 Or Keys.Control, Keys.NumPad5 Or Keys.Control
                    Call NumberKeyPressed(5, True)

                Case Keys.D6 Or Keys.Control, Keys.NumPad6 Or Keys.Control
                    Call NumberKeyPressed(6, True)

                Case Keys.D7 Or Keys.Control, Keys.NumPad7 Or Keys.Control
                    Call NumberKeyPressed(7, True)

                Case Keys.D8 Or Keys.Control, Keys.NumPad8 Or Keys.Control
                    Call NumberKeyPressed(8, True)

                Case Keys.D9 Or Keys.Control, Keys.NumPad9 Or Keys.Control
                    Call NumberKeyPressed(9, True)

                ' Zero, Backspace and Delete all pass 0, which clears a placed digit in the detail
                ' view.
                Case Keys.D0, Keys.NumPad0, Keys.Back, Keys.Delete
                    Call NumberKeyPressed(0, False)

                ' Ctrl+Alt+R opens the RegKey dialog with this computer's hash.
                Case Keys.R Or Keys.Control Or Keys.Alt
                    Dim dg As New RegKey(ComputerHash)
                    dg.ShowDialog(Me)

                Case Else
                    Return MyBase.ProcessCmdKey(msg, keyData)
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error processing key input", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Acts on digit dg, where pm means Ctrl was held. In the overview, a plain digit picks a grid.
    ''' In the detail view, Ctrl+digit toggles a candidate and a plain digit places or clears the
    ''' cell's digit. Every change goes through Moves.Add so it can be undone.
    ''' </summary>
    Private Sub NumberKeyPressed(ByVal dg As Integer, ByVal pm As Boolean)
        If Puzzle.ShowOverview Then
            ' Show summary grids:
            If pm = False Then
                ' Just select the corresponding summary grid:
                If Puzzle.Format = PuzzleFormat.Samurai Then
                    ' For Samurai, keys 1–5 choose grids 0–4 and other keys are ignored. For the
                    ' other formats, 0 chooses the central grid 9 and 1–9 choose grids 0–8.
                    If dg < 1 Or dg > 5 Then Exit Sub
                    Puzzle.SelectedGridIndex = dg - 1
                ElseIf dg = 0 Then
                    Puzzle.SelectedGridIndex = 9
                Else
                    Puzzle.SelectedGridIndex = dg - 1
                End If
                PuzzleBox.Refresh()
                If Puzzle.Format <> PuzzleFormat.Samurai Then CentralBox.Refresh()
                GridBox.Refresh()
                CandidateBox.Refresh()
                MenuCopyMarks.Enabled = Puzzle.ShowDetail
            End If
        ElseIf pm Then
            ' Add or remove candidate:
            Dim cp = Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell)
            ' Candidates of a filled cell are left unchanged.
            If cp.Digit > 0 Then Exit Sub
            Puzzle.Moves.Add(cp, dg, True)
            MenuUndo.Enabled = True
            GridBox.Refresh()
            CandidateBox.Refresh()
        Else
            ' Move digit:
            Dim cp = Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell)
            ' Zero clears a filled cell. A nonzero digit over a filled cell is ignored.
            If cp.Digit > 0 And dg = 0 Then
                Puzzle.Moves.Add(cp, 0, False)
                MenuUndo.Enabled = True
                GridBox.Refresh()
                CandidateBox.Refresh()
            ElseIf dg <> 0 AndAlso (cp.Digit = 0 And cp.Candidates(dg - 1).Eliminated = False) Then
                Puzzle.Moves.Add(cp, dg, False)
                MenuUndo.Enabled = True
                GridBox.Refresh()
                CandidateBox.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' In the detail view, this hit-tests the click against each cell rectangle as PaintGrid draws
    ''' it. The two-pixel box lines belong to no cell, so a click there selects nothing. That branch
    ''' returns early, leaving Copy Marks unchanged.
    ''' </summary>
    Private Sub GridBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridBox.MouseDown
        If Puzzle.ShowDetail Then
            Dim gr As Grid = Puzzle.SelectedGrid
            Dim cp As Cell
            Dim ix, iy, xo, yo, cx, cy As Integer
            For n As Integer = 0 To 80
                cp = gr.Cells(n)
                ix = n Mod 9
                iy = n \ 9
                xo = (ix \ 3) + 3
                yo = (iy \ 3) + 3
                cx = xo + ix * 46
                cy = yo + iy * 46
                ' Each cell spans cx to cx + 45 inclusive. For example, column 2 covers 95–140 and
                ' column 3 starts at 142.
                If e.X >= cx And e.Y >= cy And e.X <= cx + 45 And e.Y <= cy + 45 Then
                    Puzzle.SelectedCell = n
                    GridBox.Refresh()
                    CandidateBox.Refresh()
                    Exit Sub
                End If
            Next n
            Exit Sub
        Else
            ' Changing the selected grid:
            Dim kn As Integer = (e.Y \ 142) * 3 + e.X \ 142
            If Puzzle.Format = PuzzleFormat.Samurai Then
                Select Case kn
                    Case 0, 2, 4, 6, 8
                        Puzzle.SelectedGridIndex = kn \ 2
                        GridBox.Refresh()
                        PuzzleBox.Refresh()
                        CandidateBox.Refresh()
                End Select
            ElseIf kn < 9 Then
                Puzzle.SelectedGridIndex = kn
                GridBox.Refresh()
                PuzzleBox.Refresh()
                CandidateBox.Refresh()
            End If
        End If
        MenuCopyMarks.Enabled = Puzzle.ShowDetail
    End Sub

    ''' <summary>
    ''' Asks Moves.AutoPlaced to act on the selected cell, given the one-based grid number and the
    ''' selected digit. The grid is repainted only when it reports a change, and Undo follows
    ''' whether any moves remain.
    ''' </summary>
    Private Sub GridBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GridBox.DoubleClick
        If Puzzle.ShowDetail Then
            Dim cp = Puzzle.SelectedGrid.Cells(Puzzle.SelectedCell)
            If Puzzle.Moves.AutoPlaced(cp, Puzzle.SelectedGridIndex + 1, Puzzle.SelectedDigit) Then GridBox.Refresh()
            CandidateBox.Refresh()
            MenuUndo.Enabled = Puzzle.Moves.Count > 0
        End If
    End Sub

    ''' <summary>
    ''' Open returns the saved elapsed time through tm. The timer is reset to tm whether or not the
    ''' file loaded, and the title and save path are updated only on success.
    ''' </summary>
    Private Sub MenuOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuOpen.Click
        Dim tm As Integer = 0
        If OpenDlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
        If Puzzle.Open(OpenDlg.FileName, ComputerHash, tm) Then
            SaveDlg.FileName = OpenDlg.FileName
            Me.Text = "Clueless Helper - " & System.IO.Path.GetFileNameWithoutExtension(SaveDlg.FileName)
            Call SetLoaded(True)
        Else
            MessageBox.Show("This file cannot be opened for the following reason: " & Puzzle.OpenError, "Open Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Text = "Clueless Helper"
            Call SetLoaded(False)
        End If
        Call ResetTimer(tm)
        PuzzleBox.Refresh()
        If Puzzle.Format = PuzzleFormat.Samurai Then
            CentralBox.Visible = False
        Else
            CentralBox.Visible = True
            CentralBox.Refresh()
        End If
        DigitBox.Refresh()
        GridBox.Refresh()
        CandidateBox.Refresh()
        MenuCopyMarks.Enabled = Puzzle.ShowDetail
        MenuUndo.Enabled = False
    End Sub

    Private Sub MenuSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSave.Click
        ' Saved means the puzzle already has a file name. Pausing first folds the running time
        ' into TimerOffset so that the stored time is current.
        If Puzzle.Saved Then
            Call PauseTimer()
            Puzzle.Save(Puzzle.FileName, ComputerHash, TimerOffset)
        Else
            MenuSaveAs_Click(sender, e)
        End If
    End Sub

    Private Sub MenuSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSaveAs.Click
        ' The timer is paused even if the dialog is then cancelled.
        Call PauseTimer()
        If SaveDlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
        Puzzle.Save(SaveDlg.FileName, ComputerHash, TimerOffset)
        OpenDlg.FileName = SaveDlg.FileName
        Me.Text = "Clueless Helper - " & System.IO.Path.GetFileNameWithoutExtension(SaveDlg.FileName)
    End Sub

    ''' <summary>
    ''' Works like Save As but stores the file under Puzzle.FreeHash instead of ComputerHash.
    ''' </summary>
    Private Sub MenuSaveFree_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSaveFree.Click
        Call PauseTimer()
        If SaveDlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' Saved with the free seed in place of this computer's hash, so it opens on any computer.
        Puzzle.Save(SaveDlg.FileName, Puzzle.FreeHash, TimerOffset)
        OpenDlg.FileName = SaveDlg.FileName
        Me.Text = "Clueless Helper - " & System.IO.Path.GetFileNameWithoutExtension(SaveDlg.FileName)
    End Sub

    Private Sub MenuHelpTopics_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuHelpTopics.Click
        Try
            Dim guide As String = "https://www.puzzles.example/chguide.php"
            ' Mono opens no address by itself on Linux, so the desktop's xdg-open is handed it there.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                System.Diagnostics.Process.Start("xdg-open", guide)
            Else
                System.Diagnostics.Process.Start(guide)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Browser Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub MenuAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAbout.Click
        Call PauseTimer()
        Dim aw As New About()
        aw.ShowDialog(Me)
    End Sub

    Private Sub MenuRegister_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRegister.Click
        Call PauseTimer()
        ' The dialog gets the hash and server address so it can talk to the same server as the
        ' downloads.
        Dim rw As New Register(ComputerHash, WebPage)
        rw.ShowDialog(Me)
    End Sub

    ' This routine fetches a puzzle from the publication server and loads it.
    '
    ' When uid is given, that puzzle is requested, otherwise the latest one of the format.
    Private Sub GetFromSoltaRo(ByVal pf As PuzzleFormat, ByVal uid As String)

        ' The query names the format and this computer's hash. For example, Samurai with uid 123
        ' gives WebPage?request=get-samurai&cid=<hash>&id=123. With no uid, the id parameter is
        ' left out.
        Dim myUri As String
        myUri = WebPage & "?request=get-"
        Select Case pf
            Case PuzzleFormat.Clueless
                myUri &= "clueless"
            Case PuzzleFormat.Explosion
                myUri &= "explosion"
            Case PuzzleFormat.Samurai
                myUri &= "samurai"
        End Select
        myUri &= "&cid=" & ComputerHash
        If uid IsNot Nothing Then
            myUri &= "&id=" & uid
        End If
        Dim pubdate As String = ""
        Dim cllhint As String = ""
        Dim errmsg As String = Nothing
        Dim webResp As WebResponse = Nothing
        Try
            ' The timer is reset before the request, so the user is not timed while waiting.
            Call ResetTimer(0)
            Dim webReq As HttpWebRequest = WebRequest.CreateHttp(myUri)
            webReq.UserAgent = "CluelessHelper.exe"
            webResp = webReq.GetResponse()
            Dim stream As IO.Stream = webResp.GetResponseStream()
            Dim encode As Encoding = System.Text.Encoding.GetEncoding("utf-8")
            ' The format is set before parsing so that the grids addressed by the "cells" keys
            ' exist.
            Call Puzzle.SetFormat(pf, False)
            Dim reader As IO.StreamReader = New System.IO.StreamReader(stream, encode)
            Dim resp As String = reader.ReadToEnd()
            reader.Close()
            Dim jsdoc As Json.JsonDocument = New Json.JsonDocument(resp)
            ' The reply is a JSON object read key by key. "level" and "hints" together make a
            ' label such as "3 (2)". Because the hint text is appended, that label forms only when
            ' level comes before hints.
            For Each token As KeyValuePair(Of String, Json.JsonNode) In jsdoc.Root.Properties
                Select Case token.Key
                    Case "uid"
                        uid = DirectCast(token.Value, Json.JsonStringNode).Value
                    Case "pubdate"
                        pubdate = DirectCast(token.Value, Json.JsonStringNode).Value
                    Case "level"
                        cllhint = DirectCast(token.Value, Json.JsonNumberNode).Value.ToString
                    Case "hints"
                        cllhint &= " (" & DirectCast(token.Value, Json.JsonStringNode).Value & ")"
                    Case "error"
                        errmsg = DirectCast(token.Value, Json.JsonStringNode).Value
                    Case "cells"
                        ' Each key of "cells" is a one-based grid number whose value has one
                        ' character per cell. Digits become givens. Other characters still advance
                        ' the cell index, so those cells receive no given.
                        For Each cell As KeyValuePair(Of String, Json.JsonNode) In DirectCast(token.Value, Json.JsonObjectNode).Properties
                            Dim gix As Integer = Integer.Parse(cell.Key) - 1
                            Dim clue As String = DirectCast(cell.Value, Json.JsonStringNode).Value
                            For ix As Integer = 0 To clue.Length - 1
                                Dim chr As Char = clue.Chars(ix)
                                If Char.IsDigit(chr) Then
                                    Puzzle.Grids(gix).Cells(ix).SetGiven(Integer.Parse(chr.ToString))
                                End If
                            Next
                        Next
                End Select
            Next
            ' An "error" key means the puzzle is not marked loaded, though the grids may already
            ' hold digits from the same reply.
            If errmsg IsNot Nothing Then
                MessageBox.Show(errmsg, "Error Returned by puzzles.example", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Call SetLoaded(True)
                ' The download gets a name built from format, publication date and level label in
                ' the current directory. The Save dialog then starts there.
                Me.Puzzle.FileName = Environment.CurrentDirectory & "\" & pf.ToString & " " & pubdate & " " & cllhint
                Me.Text = "Clueless Helper - " & System.IO.Path.GetFileNameWithoutExtension(Puzzle.FileName)
                SaveDlg.FileName = Puzzle.FileName
                Call Puzzle.Reset()
                PuzzleBox.Refresh()
                If Puzzle.Format = PuzzleFormat.Samurai Then
                    CentralBox.Visible = False
                Else
                    CentralBox.Visible = True
                    CentralBox.Refresh()
                End If
                DigitBox.Refresh()
                GridBox.Refresh()
                CandidateBox.Refresh()
                MenuCopyMarks.Enabled = False
                MenuUndo.Enabled = False
            End If
        Catch e As Exception
            MessageBox.Show(e.Message, "Web Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The response is closed on success, on a server error and on an exception alike.
            If webResp IsNot Nothing Then
                webResp.Close()
            End If
        End Try
    End Sub

    Private Sub MenuGetCS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGetCS.Click
        Call GetFromSoltaRo(PuzzleFormat.Clueless, Nothing)
    End Sub

    Private Sub MenuGetCX_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGetCX.Click
        Call GetFromSoltaRo(PuzzleFormat.Explosion, Nothing)
    End Sub

    Private Sub MenuGetSA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGetSA.Click
        Call GetFromSoltaRo(PuzzleFormat.Samurai, Nothing)
    End Sub

    ''' <summary>
    ''' Builds the machine identity from the machine name plus the Windows ProductId, using the
    ''' 64-bit registry view. If the key is missing, the machine name is used twice; if the value is
    ''' missing, the name is also the fallback. The registry reads are outside the Try, so a failure
    ''' there propagates out of the constructor.
    ''' </summary>
    Private Sub GetComputerHash()
        Dim sb As String = System.Environment.MachineName
        Dim buff() As Byte
        Dim hash() As Byte
        ' Get the computer's registration ID:
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            Using subk As Microsoft.Win32.RegistryKey = key.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\DefaultProductKey", False)
                If subk Is Nothing Then
                    sb &= System.Environment.MachineName
                Else
                    sb &= Convert.ToString(subk.GetValue("ProductId", System.Environment.MachineName))
                End If
            End Using
        End Using
        ' Compute the SHA1 checksum of the computer ID and convert it to hex
        buff = Encoding.UTF8.GetBytes(sb)
        ' Each of the 20 hash bytes becomes two uppercase hex characters, making 40 in all. A byte
        ' below 16, such as 0x0A, is padded to "0A".
        hash = New SHA1CryptoServiceProvider().ComputeHash(buff)
        ComputerHash = ""
        For Each b As Byte In hash
            Dim h As String = b.ToString("X")
            If h.Length = 1 Then
                ComputerHash &= "0" & h
            Else
                ComputerHash &= h
            End If
        Next

        ' Substitute a "changed" computer identifier stored in a file, if present
        Try
            ' The optional satellite file holds three lines: the computed hash, a replacement id,
            ' and a signature. The replacement is accepted only when the first line equals this
            ' computer's hash and the third equals GetHash of the first two joined.
            Dim satf As String = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\satellite.txt"
            If IO.File.Exists(satf) Then
                Dim satr As IO.StreamReader = New IO.StreamReader(satf)
                Dim satc As String = satr.ReadLine
                Dim satn As String = satr.ReadLine
                Dim sats As String = satr.ReadLine
                satr.Close()
                If satc = ComputerHash AndAlso sats = GetHash(satc & satn) Then
                    ComputerHash = satn
                End If
            End If
        Catch ex As Exception
            ' A read failure is reported as a warning and leaves the computed hash in place.
            MessageBox.Show(ex.Message, "Unexpected Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Prefixes a fixed salt to the text before hashing. It formats the result exactly as
    ''' GetComputerHash does, so the satellite check compares strings of matching form.
    ''' </summary>
    Friend Shared Function GetHash(ByVal hs As String) As String
        ' Computes the salted SHA1 checksum of the string as hex
        Dim buff() As Byte = Encoding.UTF8.GetBytes("<HASH_SALT>" & hs)
        Dim hash() As Byte = New SHA1CryptoServiceProvider().ComputeHash(buff)
        GetHash = ""
        For Each b As Byte In hash
            Dim h As String = b.ToString("X")
            If h.Length = 1 Then
                GetHash &= "0" & h
            Else
                GetHash &= h
            End If
        Next
    End Function

    ''' <summary>
    ''' Pauses the timer while the catalog is open, then downloads the chosen puzzle only if the
    ''' dialog returns OK. The two handlers that follow differ only in format.
    ''' </summary>
    Private Sub MenuCSCat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCSCat.Click
        Call PauseTimer()
        Dim cat As New Catalog(ComputerHash, WebPage, PuzzleFormat.Clueless)
        If cat.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Call GetFromSoltaRo(PuzzleFormat.Clueless, cat.SelectedUID)
        End If
    End Sub

    Private Sub MenuCXCat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCXCat.Click
        Call PauseTimer()
        Dim cat As New Catalog(ComputerHash, WebPage, PuzzleFormat.Explosion)
        If cat.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Call GetFromSoltaRo(PuzzleFormat.Explosion, cat.SelectedUID)
        End If
    End Sub

    Private Sub MenuSACat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSACat.Click
        Call PauseTimer()
        Dim cat As New Catalog(ComputerHash, WebPage, PuzzleFormat.Samurai)
        If cat.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Call GetFromSoltaRo(PuzzleFormat.Samurai, cat.SelectedUID)
        End If
    End Sub

    ''' <summary>
    ''' Clicking the timer toggles it. Starting records the tick, and stopping goes through
    ''' PauseTimer so that the stretch is added.
    ''' </summary>
    Private Sub TimerBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TimerBox.Click
        If Timer1.Enabled = False Then
            StartTick = Environment.TickCount
            Timer1.Enabled = True
            TimerBox.Refresh()
        Else
            Call PauseTimer()
        End If
    End Sub

    ''' <summary>
    ''' The shown time is the stored offset plus the current run. Milliseconds times 10000 gives
    ''' Date ticks of 100 ns. For example, 90000 ms shows 00:01:30. Hours wrap after 24.
    ''' </summary>
    Private Sub TimerBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles TimerBox.Paint
        Dim tx As Integer = TimerOffset
        Dim tr As Boolean = Timer1.Enabled
        If tr Then
            tx += Environment.TickCount - StartTick
        End If
        Dim ct As String = New Date(tx * 10000L).ToString("HH:mm:ss")
        If tr Then
            ControlPaint.DrawBorder3D(e.Graphics, 0, 0, TimerBox.Width, TimerBox.Height, Border3DStyle.SunkenOuter, Border3DSide.All)
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, 1, 1, TimerBox.Width - 2, TimerBox.Height - 2)
            e.Graphics.DrawString(ct, BtnFont, Brushes.DarkBlue, 2, 3)
        Else
            ControlPaint.DrawBorder3D(e.Graphics, 0, 0, TimerBox.Width, TimerBox.Height, Border3DStyle.RaisedInner, Border3DSide.All)
            e.Graphics.DrawString(ct, BtnFont, Brushes.DarkBlue, 1, 2)
        End If
    End Sub

    ''' <summary>
    ''' Each tick only repaints; the elapsed time is always computed from TickCount, not counted by
    ''' ticks.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        TimerBox.Refresh()
    End Sub

    ''' <summary>
    ''' Minimizing pauses a running stopwatch, and restoring does not restart it.
    ''' </summary>
    Private Sub Main_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.SizeChanged
        If Me.WindowState = FormWindowState.Minimized Then
            If Timer1.Enabled Then
                Call PauseTimer()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The format is set before pasting so that grids exist for the 81-character blocks. The two
    ''' handlers that follow do the same for Explosion and Samurai.
    ''' </summary>
    Private Sub MenuPasteCS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPasteCS.Click
        Puzzle.SetFormat(PuzzleFormat.Clueless, False)
        Call PasteFromClipboard()
    End Sub

    Private Sub MenuPasteCX_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPasteCX.Click
        Puzzle.SetFormat(PuzzleFormat.Explosion, False)
        Call PasteFromClipboard()
    End Sub

    Private Sub MenuPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPaste.Click
        Puzzle.SetFormat(PuzzleFormat.Samurai, False)
        Call PasteFromClipboard()
    End Sub

    ''' <summary>
    ''' Copies each cell's pencilmarks for the selected grid in cell order, separated by single
    ''' spaces, with the trailing space removed.
    ''' </summary>
    Private Sub MenuCopyMarks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCopyMarks.Click
        If Puzzle.ShowOverview Then Exit Sub
        Dim sb As String = ""
        For Each cp As Cell In Puzzle.SelectedGrid.Cells
            sb &= cp.Pencilmarks & " "
        Next
        Clipboard.SetDataObject(sb.TrimEnd(), True)
    End Sub

    ''' <summary>
    ''' Undo stays enabled only while recorded moves remain.
    ''' </summary>
    Private Sub MenuUndo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuUndo.Click
        Puzzle.Moves.Undo()
        MenuUndo.Enabled = Puzzle.Moves.Count > 0
        GridBox.Refresh()
        CandidateBox.Refresh()
    End Sub

    Private Sub MenuSatellite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSatellite.Click
        Dim sd As New RegSatellite
        sd.ShowDialog(Me)
    End Sub
End Class
