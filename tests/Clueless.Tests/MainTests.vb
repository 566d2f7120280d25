''' <summary>
''' The jobs of the main window, driven through its own handlers and keys.
''' </summary>
Public Class MainTests
    ''' <summary>
    ''' The cell's centre in the detail view, with PaintGrid's geometry.
    ''' </summary>
    Private Shared Sub ClickCell(ByVal mf As Main, ByVal n As Integer)
        ' Cells run row by row, so ix is the column and iy the row. For n = 10, ix = iy = 1 and
        ' each coordinate is 0 + 3 + 46 + 20 = 69; from column 3 on, ix \ 3 adds a pixel per box
        ' passed, so column 4 gives 1 + 3 + 184 + 20 = 208.
        Dim ix As Integer = n Mod 9
        Dim iy As Integer = n \ 9
        Ui.Mouse(mf, "GridBox_MouseDown", ix \ 3 + 3 + ix * 46 + 20, iy \ 3 + 3 + iy * 46 + 20)
    End Sub

    <Fact>
    Sub StartShowsEmptyCluelessOverview()
        ' A new window starts on Clueless in overview with the central picture shown; grid 9, the
        ' central one, holds 81 zeros, meaning no givens.
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim pz As Puzzle = Ui.PuzzleOf(mf)
                   Assert.Equal("Clueless Helper", mf.Text)
                   Assert.Equal(PuzzleFormat.Clueless, pz.Format)
                   Assert.True(pz.ShowOverview)
                   Assert.True(CType(Ui.Member(mf, "CentralBox"), PictureBox).Visible)
                   Assert.Equal(New String("0"c, 81), pz.Grids(9).Givens)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub GetLatestLoadsThePuzzleAndTitlesTheWindow()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   ' The window title joins format, publication date, level and hints from the
                   ' server's reply.
                   Assert.Empty(Ui.Dialogs(Sub() Ui.Click(mf, "MenuGetCS_Click")))
                   Assert.Equal("Clueless Helper - Clueless 2026-12-06 4 (3 letters)", mf.Text)
                   ' Grid indices start at 0 while the server's grid keys start at 1, so grid 8
                   ' holds the line keyed 9.
                   Assert.Equal(Ui.Data("clueless-2026-12-06", "9"), Ui.PuzzleOf(mf).Grids(8).Givens)
                   Assert.True(CType(Ui.Member(mf, "MenuSave"), MenuItem).Enabled)
                   ' A server error is shown and leaves the title.
                   Dim seen = Ui.Dialogs(Sub() Ui.Invoke(mf, "GetFromSoltaRo", PuzzleFormat.Explosion, "no-such-puzzle"))
                   Assert.Equal({"Error Returned by puzzles.example"}, seen)
                   Assert.Equal("Clueless Helper - Clueless 2026-12-06 4 (3 letters)", mf.Text)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub ArchivePuzzleIsPickedInTheCatalog()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim listed As New List(Of String)
                   ' The lambda gets the Catalog form, records the listed texts and picks the
                   ' second entry before OK, which takes SelectedUID from the UIDs list kept in
                   ' the same order.
                   Dim seen = Ui.Dialogs(Sub() Ui.Click(mf, "MenuSACat_Click"),
                                         Sub(f)
                                             Dim lb As ListBox = CType(f, Catalog).ListPuzzles
                                             listed.AddRange(lb.Items.Cast(Of String))
                                             lb.SelectedIndex = 1
                                             CType(f, Catalog).ButtonOK.PerformClick()
                                         End Sub)
                   Assert.Equal({"Select Samurai From Archive"}, seen)
                   ' The server sorts its files newest first and Catalog keeps the reply's order,
                   ' so index 1 is the older Samurai puzzle, whose date, level and hints then
                   ' appear in the title.
                   Assert.Equal({"2026-12-08, level 4 (gattai)", "2026-12-01, level 3 (gattai)"}, listed)
                   Assert.Equal("Clueless Helper - Samurai 2026-12-01 3 (gattai)", mf.Text)
                   Assert.Equal(Ui.Data("samurai-2026-12-01", "5"), Ui.PuzzleOf(mf).Grids(4).Givens)
                   ' Samurai has no central grid, so its picture is hidden.
                   Assert.False(CType(Ui.Member(mf, "CentralBox"), PictureBox).Visible)
                   ' Cancel fetches nothing.
                   Ui.Dialogs(Sub() Ui.Click(mf, "MenuCXCat_Click"))
                   Assert.Equal(PuzzleFormat.Samurai, Ui.PuzzleOf(mf).Format)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub SaveAsSaveAndOpenKeepTheGameAndClock()
        Ui.Run(Sub()
                   Dim fn As String = Ui.TempFile(".clu")
                   Dim mf As Main = Ui.NewMain()
                   Ui.Click(mf, "MenuGetCX_Click")
                   ' The clock runs for about 60 ms before saving, so the saved offset must be at
                   ' least 60.
                   Ui.Click(mf, "TimerBox_Click")
                   Thread.Sleep(60)
                   CType(Ui.Member(mf, "SaveDlg"), SaveFileDialog).FileName = fn
                   Assert.Equal({"Save Clueless Puzzle"}, Ui.Dialogs(Sub() Ui.Click(mf, "MenuSaveAs_Click"), AddressOf Ui.Accept))
                   ' Save As writes the clock's total as a T= line; the upper bound of a minute
                   ' only guards against a stray value.
                   Dim tm As Integer = CInt(Ui.Member(mf, "TimerOffset"))
                   Assert.InRange(tm, 60, 60000)
                   Assert.Contains("T=" & tm.ToString, File.ReadAllLines(fn))
                   ' Save writes to the same file without a dialog.
                   Dim empty As Integer = Ui.PuzzleOf(mf).Grids(2).Givens.IndexOf("0")
                   Ui.PuzzleOf(mf).Grids(2).Cells(empty).Place(9)
                   Assert.Empty(Ui.Dialogs(Sub() Ui.Click(mf, "MenuSave_Click")))
                   mf.Close()
                   ' A second window reads the file back: title from the file name, format, placed
                   ' digit and clock offset all return.
                   Dim op As Main = Ui.NewMain()
                   CType(Ui.Member(op, "OpenDlg"), OpenFileDialog).FileName = fn
                   Assert.Equal({"Open Clueless Puzzle"}, Ui.Dialogs(Sub() Ui.Click(op, "MenuOpen_Click"), AddressOf Ui.Accept))
                   Assert.Equal("Clueless Helper - " & Path.GetFileNameWithoutExtension(fn), op.Text)
                   Assert.Equal(PuzzleFormat.Explosion, Ui.PuzzleOf(op).Format)
                   Assert.Equal(9, Ui.PuzzleOf(op).Grids(2).Cells(empty).Digit)
                   Assert.Equal(tm, CInt(Ui.Member(op, "TimerOffset")))
                   ' A refused file is named in an Open Error.
                   File.WriteAllText(fn, "not a puzzle")
                   Assert.Equal({"Open Clueless Puzzle", "Open Error"}, Ui.Dialogs(Sub() Ui.Click(op, "MenuOpen_Click"), AddressOf Ui.Accept))
                   ' A failed open leaves no puzzle name in the title and disables Save.
                   Assert.Equal("Clueless Helper", op.Text)
                   Assert.False(CType(Ui.Member(op, "MenuSave"), MenuItem).Enabled)
                   op.Close()
                   File.Delete(fn)
               End Sub)
    End Sub

    <Fact>
    Sub ShowAllRestartAndExit()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim pz As Puzzle = Ui.PuzzleOf(mf)
                   ' Pressing 1 in the overview opens grid 0, and the first 0 in its givens is an
                   ' empty cell that can take a 3.
                   Ui.Click(mf, "MenuGetCS_Click")
                   Ui.Press(mf, Keys.D1)
                   Dim empty As Integer = pz.Grids(0).Givens.IndexOf("0")
                   pz.SelectedCell = empty
                   Ui.Press(mf, Keys.D3)
                   Assert.Equal(3, pz.Grids(0).Cells(empty).Digit)
                   Ui.Click(mf, "MenuShowAll_Click")
                   Assert.True(pz.ShowOverview)
                   ' Restart removes placed digits but keeps the givens, and it empties the undo
                   ' history, so Undo is disabled.
                   Ui.Click(mf, "MenuRestart_Click")
                   Assert.Equal(0, pz.Grids(0).Cells(empty).Digit)
                   Assert.Equal(Ui.Data("clueless-2026-12-06", "1"), pz.Grids(0).Givens)
                   Assert.False(CType(Ui.Member(mf, "MenuUndo"), MenuItem).Enabled)
                   Ui.Click(mf, "MenuExit_Click")
                   ' Exit closes the window, so it ends disposed.
                   Assert.True(mf.IsDisposed)
               End Sub)
    End Sub

    <Fact>
    Sub GridsAreChosenByButtonsClicksAndKeys()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim pz As Puzzle = Ui.PuzzleOf(mf)
                   ' The overview picture, the central picture, Home, End and PageUp or PageDown
                   ' each change the selected grid or return to the overview.
                   Ui.Mouse(mf, "PuzzleBox_MouseDown", 20, 40)
                   Assert.Equal(7, pz.SelectedGridIndex)
                   Ui.Mouse(mf, "CentralBox_MouseDown", 5, 5)
                   Assert.Equal(9, pz.SelectedGridIndex)
                   ' Copy Possibilities is enabled once a grid, here grid 9, is selected.
                   Assert.True(CType(Ui.Member(mf, "MenuCopyMarks"), MenuItem).Enabled)
                   Ui.Press(mf, Keys.Home)
                   Assert.True(pz.ShowOverview)
                   ' The point is two 142 steps across and one down, plus 10 each way; the
                   ' assertion ties it to grid index 5.
                   Ui.Mouse(mf, "GridBox_MouseDown", 142 * 2 + 10, 142 + 10)
                   Assert.Equal(5, pz.SelectedGridIndex)
                   Ui.Press(mf, Keys.End)
                   Assert.Equal(9, pz.SelectedGridIndex)
                   ' PageDown from grid 9 reaches the overview, and two PageUp presses from there
                   ' reach grid 8.
                   Ui.Press(mf, Keys.PageDown)
                   Assert.True(pz.ShowOverview)
                   Ui.Press(mf, Keys.PageUp)
                   Ui.Press(mf, Keys.PageUp)
                   Assert.Equal(8, pz.SelectedGridIndex)
                   Ui.Press(mf, Keys.Home)
                   ' In the overview a digit key picks a grid one below it, so 3 gives index 2,
                   ' while 0 gives the central grid 9.
                   Ui.Press(mf, Keys.D3)
                   Assert.Equal(2, pz.SelectedGridIndex)
                   Ui.Press(mf, Keys.Home)
                   Ui.Press(mf, Keys.D0)
                   Assert.Equal(9, pz.SelectedGridIndex)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub PlayingAGridPlacesClearsAndMarks()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim pz As Puzzle = Ui.PuzzleOf(mf)
                   Ui.Click(mf, "MenuGetCS_Click")
                   Ui.Press(mf, Keys.D1)
                   ClickCell(mf, 10)
                   Assert.Equal(10, pz.SelectedCell)
                   ' The arrows sum to +1 +9 −9 +9 −1 +1 = +10, so cell 10 becomes cell 20.
                   Ui.Press(mf, Keys.Right)
                   Ui.Press(mf, Keys.Down)
                   Ui.Press(mf, Keys.Up)
                   Ui.Press(mf, Keys.Down)
                   Ui.Press(mf, Keys.Left)
                   Ui.Press(mf, Keys.Right)
                   Assert.Equal(20, pz.SelectedCell)
                   Dim ce As Cell = pz.Grids(0).Cells(20)
                   ' 5 fills the empty cell, 6 can't replace it, and Back empties it again.
                   Ui.Press(mf, Keys.D5)
                   Assert.Equal(5, ce.Digit)
                   Ui.Press(mf, Keys.D6)
                   Assert.Equal(5, ce.Digit)
                   Ui.Press(mf, Keys.Back)
                   Assert.Equal(0, ce.Digit)
                   ' Ctrl with a digit toggles that candidate; Candidates is 0-based, so digit 5
                   ' sits in slot 4.
                   Ui.Press(mf, Keys.D5 Or Keys.Control)
                   Assert.True(ce.Candidates(4).Eliminated)
                   ' An eliminated digit can't be placed.
                   Ui.Press(mf, Keys.D5)
                   Assert.Equal(0, ce.Digit)
                   ' The candidate strip is hit at 4 × 24 + 5, inside slot 4, which opens 5 again.
                   Ui.Mouse(mf, "CandidateBox_MouseDown", 4 * 24 + 5, 5)
                   Assert.False(ce.Candidates(4).Eliminated)
                   ' The digit strip is hit at 3 × 22 + 5, selecting digit 3; Space then toggles
                   ' the selected digit in the cell, striking 3 from slot 2.
                   Ui.Mouse(mf, "DigitBox_MouseDown", 3 * 22 + 5, 5)
                   Assert.Equal(3, pz.SelectedDigit)
                   Ui.Press(mf, Keys.Space)
                   Assert.True(ce.Candidates(2).Eliminated)
                   ' Comma steps the selected digit down and period steps it up: 3 to 2, then 2 to
                   ' 3 to 4.
                   Ui.Press(mf, Keys.OemComma)
                   Assert.Equal(2, pz.SelectedDigit)
                   Ui.Press(mf, Keys.OemPeriod)
                   Ui.Press(mf, Keys.OemPeriod)
                   Assert.Equal(4, pz.SelectedDigit)
                   ' With 3 already struck, toggling 1, 2 and 4 to 8 leaves 9 as the only open
                   ' candidate, and the double-click places it.
                   For Each d As Keys In {Keys.D1, Keys.D2, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8}
                       Ui.Press(mf, d Or Keys.Control)
                   Next
                   Ui.Click(mf, "GridBox_DoubleClick")
                   Assert.Equal(9, ce.Digit)
                   ' Row 1 holds the givens 6, 5, 8, 7 and 3. With 2 and 3 struck from its other
                   ' empty cells, a highlighted 2 is forced into cell 5, and the given 3 is not.
                   For Each n As Integer In {2, 6, 7}
                       ClickCell(mf, n)
                       Ui.Press(mf, Keys.D2 Or Keys.Control)
                       Ui.Press(mf, Keys.D3 Or Keys.Control)
                   Next
                   ' The double-click tries the selected digit, not the cell's own candidates; 3
                   ' is a given in this row, so nothing is placed.
                   ClickCell(mf, 5)
                   Ui.Mouse(mf, "DigitBox_MouseDown", 3 * 22 + 5, 5)
                   Ui.Click(mf, "GridBox_DoubleClick")
                   Assert.Equal(0, pz.Grids(0).Cells(5).Digit)
                   Ui.Press(mf, Keys.OemComma)
                   Ui.Click(mf, "GridBox_DoubleClick")
                   Assert.Equal(2, pz.Grids(0).Cells(5).Digit)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub UndoReversesTheLastMove()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim pz As Puzzle = Ui.PuzzleOf(mf)
                   Dim undo As MenuItem = CType(Ui.Member(mf, "MenuUndo"), MenuItem)
                   ' In the overview, 2 opens grid 1 with cell 0 selected; the two moves are
                   ' striking 7 from cell 0 and placing 4 in cell 1, undone latest first.
                   Ui.Press(mf, Keys.D2)
                   Ui.Press(mf, Keys.D7 Or Keys.Control)
                   Ui.Press(mf, Keys.Right)
                   Ui.Press(mf, Keys.D4)
                   Assert.True(undo.Enabled)
                   Ui.Click(mf, "MenuUndo_Click")
                   ' An undone placement leaves an empty cell with all nine candidates open.
                   Assert.Equal("123456789", pz.Grids(1).Cells(1).Pencilmarks)
                   Assert.True(pz.Grids(1).Cells(0).Candidates(6).Eliminated)
                   ' The strike is still in the history, so Undo stays enabled until the second
                   ' undo empties it.
                   Assert.True(undo.Enabled)
                   Ui.Click(mf, "MenuUndo_Click")
                   Assert.False(pz.Grids(1).Cells(0).Candidates(6).Eliminated)
                   Assert.False(undo.Enabled)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub CopySolutionTakesOnlyASolvedCentralGrid()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim pz As Puzzle = Ui.PuzzleOf(mf)
                   Clipboard.SetText("before")
                   ' Cells 0 to 79 get n Mod 9 + 1, so every row reads 1 to 9; while cell 80 is
                   ' empty, Copy raises a Copy Error and the clipboard keeps its text.
                   For n As Integer = 0 To 79
                       pz.Grids(9).Cells(n).Place(n Mod 9 + 1)
                   Next
                   Assert.Equal({"Copy Error"}, Ui.Dialogs(Sub() Ui.Click(mf, "MenuCopy_Click")))
                   Assert.Equal("before", Clipboard.GetText())
                   ' Cell 80 takes 80 Mod 9 + 1 = 9, completing the grid, and Copy then gives its
                   ' 81 digits row by row.
                   pz.Grids(9).Cells(80).Place(9)
                   Ui.Click(mf, "MenuCopy_Click")
                   Assert.Equal(String.Concat(Enumerable.Repeat("123456789", 9)), Clipboard.GetText())
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub CopyPossibilitiesTakesTheSelectedGridsMarks()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   ' Digit 4 opens grid 3; cell 0 loses candidate 2 and cell 1 takes a 5, so Copy
                   ' Possibilities gives each cell's Pencilmarks in cell order, separated by
                   ' spaces, with 79 untouched cells left.
                   Ui.Press(mf, Keys.D4)
                   Ui.Press(mf, Keys.D2 Or Keys.Control)
                   Ui.Press(mf, Keys.Right)
                   Ui.Press(mf, Keys.D5)
                   Ui.Click(mf, "MenuCopyMarks_Click")
                   Assert.Equal("13456789 5 " & String.Join(" ", Enumerable.Repeat("123456789", 79)), Clipboard.GetText())
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub PasteTakesASamuraiPuzzleAndRefusesOtherText()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   ' Five lines keyed 1 to 5, joined by CR LF, make a Samurai puzzle whose grid 4
                   ' is the fifth line.
                   Dim lines = Enumerable.Range(1, 5).Select(Function(g) Ui.Data("samurai-2026-12-08", g.ToString))
                   Clipboard.SetText(String.Join(vbCrLf, lines))
                   Assert.Empty(Ui.Dialogs(Sub() Ui.Click(mf, "MenuPaste_Click")))
                   Assert.Equal(PuzzleFormat.Samurai, Ui.PuzzleOf(mf).Format)
                   Assert.Equal(lines.Last(), Ui.PuzzleOf(mf).Grids(4).Givens)
                   Assert.True(CType(Ui.Member(mf, "MenuRestart"), MenuItem).Enabled)
                   ' Text that isn't a puzzle raises a Paste Error and leaves the loaded puzzle in
                   ' place.
                   Clipboard.SetText("12345 is no puzzle")
                   Assert.Equal({"Paste Error"}, Ui.Dialogs(Sub() Ui.Click(mf, "MenuPaste_Click")))
                   Assert.Equal(lines.First(), Ui.PuzzleOf(mf).Grids(0).Givens)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub ClockRunsOnClickAndPausesForDialogsAndMinimising()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim t1 As System.Windows.Forms.Timer = CType(Ui.Member(mf, "Timer1"), System.Windows.Forms.Timer)
                   ' TimerBox_Click starts and stops Timer1; after 60 ms of running, the offset
                   ' must hold at least 30, leaving slack for timer resolution.
                   Ui.Click(mf, "TimerBox_Click")
                   Assert.True(t1.Enabled)
                   Thread.Sleep(60)
                   Ui.Click(mf, "TimerBox_Click")
                   Assert.False(t1.Enabled)
                   Dim tm As Integer = CInt(Ui.Member(mf, "TimerOffset"))
                   Assert.InRange(tm, 30, 60000)
                   Ui.Click(mf, "TimerBox_Click")
                   ' Opening the Register dialog stops a running clock, and the time already
                   ' counted is kept, so the offset never drops.
                   Ui.Dialogs(Sub() Ui.Click(mf, "MenuRegister_Click"))
                   Assert.False(t1.Enabled)
                   Assert.True(CInt(Ui.Member(mf, "TimerOffset")) >= tm)
                   Ui.Click(mf, "TimerBox_Click")
                   ' The window manager minimises the window, and its SizeChanged pauses the clock.
                   mf.WindowState = FormWindowState.Minimized
                   ' The minimise arrives through window messages, so DoEvents lets the form
                   ' handle them, for up to 50 × 50 ms.
                   For n As Integer = 1 To 50
                       If Not t1.Enabled Then Exit For
                       Application.DoEvents()
                       Thread.Sleep(50)
                   Next
                   Assert.False(t1.Enabled)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub OnlineUserGuideGoesToTheDesktopBrowser()
        Ui.Run(Sub()
                   ' An xdg-open script placed ahead of the rest of PATH writes its first argument
                   ' to the file url, recording the page the Help menu opens.
                   Dim dir As String = Ui.TempFile("")
                   Directory.CreateDirectory(dir)
                   File.WriteAllText(Path.Combine(dir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & dir & "/url""" & vbLf)
                   Process.Start("chmod", "+x " & Path.Combine(dir, "xdg-open")).WaitForExit()
                   Dim old As String = Environment.GetEnvironmentVariable("PATH")
                   Environment.SetEnvironmentVariable("PATH", dir & ":" & old)
                   Dim mf As Main = Ui.NewMain()
                   Try
                       Assert.Empty(Ui.Dialogs(Sub() Ui.Click(mf, "MenuHelpTopics_Click")))
                       Dim url As String = Path.Combine(dir, "url")
                       ' The script runs in its own process, so its file is polled for up to 50 ×
                       ' 100 ms.
                       For n As Integer = 1 To 50
                           If File.Exists(url) Then Exit For
                           Thread.Sleep(100)
                       Next
                       Assert.Equal("https://www.puzzles.example/chguide.php", File.ReadAllText(url).Trim())
                   Finally
                       ' PATH is restored even if an assertion fails, so later runs find the real
                       ' programs again.
                       Environment.SetEnvironmentVariable("PATH", old)
                       mf.Close()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Sub AboutShowsTheVersion()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim shown As String = Nothing
                   ' About's constructor writes Application.ProductVersion into the label, which
                   ' must match the assembly's informational version.
                   Dim seen = Ui.Dialogs(Sub() Ui.Click(mf, "MenuAbout_Click"), Sub(f) shown = CType(f, About).LabelVersion.Text)
                   Assert.Equal({"About Clueless Helper"}, seen)
                   ' The Clueless assembly's own version, as digits and dots alone.
                   Assert.Matches("^Version [0-9.]+$", shown)
                   Assert.Equal("Version " & GetType(Main).Assembly.GetCustomAttribute(Of AssemblyInformationalVersionAttribute)().InformationalVersion, shown)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub RegisterShowsTheRefusalAndChecksNameAndMail()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim states As New List(Of Boolean)
                   Dim status As String = Nothing
                   Dim seen = Ui.Dialogs(Sub() Ui.Click(mf, "MenuRegister_Click"),
                                         Sub(f)
                                             Dim rg As Register = CType(f, Register)
                                             ' The status label already shows the refusal when the
                                             ' form opens, then shows it again after Register,
                                             ' with the user box still editable.
                                             status = rg.LabelStatus.Text
                                             ' Each pair is split on |; only the first enables
                                             ' Register, while a one-letter name, no dot after @,
                                             ' nothing before @ or a trailing dot keep it
                                             ' disabled.
                                             For Each nm In {"Ann Lee|ann@example.org", "A|ann@example.org", "Ann Lee|ann@example", "Ann Lee|@example.org", "Ann Lee|ann@example."}
                                                 rg.TextUser.Text = nm.Split("|"c)(0)
                                                 rg.TextMail.Text = nm.Split("|"c)(1)
                                                 states.Add(rg.ButtonRegister.Enabled)
                                             Next
                                             rg.TextUser.Text = "Ann Lee"
                                             rg.TextMail.Text = "ann@example.org"
                                             rg.ButtonRegister.PerformClick()
                                             status &= "|" & rg.LabelStatus.Text & "|" & rg.TextUser.Enabled.ToString
                                         End Sub)
                   Assert.Equal({"Register Clueless Helper"}, seen)
                   Dim refusal As String = "Registration is not available from this server"
                   Assert.Equal(refusal & "|" & refusal & "|True", status)
                   Assert.Equal({True, False, False, False, False}, states)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub CtrlAltRShowsTheRegistrationKey()
        Ui.Run(Sub()
                   Dim mf As Main = Ui.NewMain()
                   Dim shown As String = Nothing
                   ' Ctrl+Alt+R opens a Registration Key dialog whose TextBox1 holds ComputerHash:
                   ' 40 upper-case hex digits.
                   Dim seen = Ui.Dialogs(Sub() Ui.Press(mf, Keys.R Or Keys.Control Or Keys.Alt), Sub(f) shown = CType(Ui.Member(f, "TextBox1"), TextBox).Text)
                   Assert.Equal({"Registration Key"}, seen)
                   Assert.Matches("^[0-9A-F]{40}$", shown)
                   Assert.Equal(Ui.Member(mf, "ComputerHash"), shown)
                   mf.Close()
               End Sub)
    End Sub

    <Fact>
    Sub OwnerMenuStaysHiddenAndItsItemsWork()
        Ui.Run(Sub()
                   Dim fn As String = Ui.TempFile(".clu")
                   Dim mf As Main = Ui.NewMain()
                   ' MenuGarrinor stays hidden, but its handlers still work: nine grid lines
                   ' joined with no separator load an Explosion or a Clueless puzzle, as the
                   ' handler chooses.
                   Assert.False(CType(Ui.Member(mf, "MenuGarrinor"), MenuItem).Visible)
                   Clipboard.SetText(String.Concat(Enumerable.Range(1, 9).Select(Function(g) Ui.Data("explosion-2026-11-22", g.ToString))))
                   Ui.Click(mf, "MenuPasteCX_Click")
                   Assert.Equal(PuzzleFormat.Explosion, Ui.PuzzleOf(mf).Format)
                   Clipboard.SetText(String.Concat(Enumerable.Range(1, 9).Select(Function(g) Ui.Data("clueless-2026-11-29", g.ToString))))
                   Ui.Click(mf, "MenuPasteCS_Click")
                   Assert.Equal(PuzzleFormat.Clueless, Ui.PuzzleOf(mf).Format)
                   Assert.Equal(Ui.Data("clueless-2026-11-29", "7"), Ui.PuzzleOf(mf).Grids(6).Givens)
                   ' Save Free writes no time and opens with any computer's key.
                   CType(Ui.Member(mf, "SaveDlg"), SaveFileDialog).FileName = fn
                   Ui.Dialogs(Sub() Ui.Click(mf, "MenuSaveFree_Click"), AddressOf Ui.Accept)
                   Assert.DoesNotContain(File.ReadAllLines(fn), Function(li) li.StartsWith("T="))
                   Dim tm As Integer
                   ' A Puzzle made for Samurai still opens the free file under another computer's
                   ' key and returns True, taking the Clueless grids from it.
                   Dim op As New Puzzle(PuzzleFormat.Samurai)
                   Assert.True(op.Open(fn, "ANOTHER-COMPUTER", tm))
                   Assert.Equal(Ui.Data("clueless-2026-11-29", "7"), op.Grids(6).Givens)
                   ' The same menu opens the Make Satellite form.
                   Assert.Equal({"Make Satellite"}, Ui.Dialogs(Sub() Ui.Click(mf, "MenuSatellite_Click")))
                   mf.Close()
                   File.Delete(fn)
               End Sub)
    End Sub

    <Fact>
    Sub SatelliteFileReplacesTheKeyOnlyWhenItsHashMatches()
        Ui.Run(Sub()
                   ' A satellite.txt beside the executable is read when Main starts.
                   Dim sf As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "satellite.txt")
                   Dim mf As Main = Ui.NewMain()
                   Dim own As String = CStr(Ui.Member(mf, "ComputerHash"))
                   mf.Close()
                   Try
                       ' Saved with this computer's own key and the id SATELLITE-7, the file's
                       ' third line is Main.GetHash of key plus id, so the next window takes the
                       ' id as its ComputerHash.
                       RegSatellite.Save(sf, own, "SATELLITE-7")
                       mf = Ui.NewMain()
                       Assert.Equal("SATELLITE-7", Ui.Member(mf, "ComputerHash"))
                       mf.Close()
                       Dim li As String() = File.ReadAllLines(sf)
                       ' Dropping the hash's first character and appending 0 keeps its length but
                       ' alters it, so the check fails and the window keeps its own key.
                       li(2) = li(2).Substring(1) & "0"
                       File.WriteAllLines(sf, li)
                       mf = Ui.NewMain()
                       Assert.Equal(own, Ui.Member(mf, "ComputerHash"))
                       mf.Close()
                   Finally
                       ' Deleting the file in Finally keeps it from changing the key of any later
                       ' window.
                       File.Delete(sf)
                   End Try
               End Sub)
    End Sub
End Class
