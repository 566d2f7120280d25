''' <summary>
''' Tests for Puzzle covering three areas: how grids of the Clueless, Explosion and Samurai formats
''' share cells, how the Moves history records and undoes changes and places forced digits, and how
''' Save and Open round-trip a puzzle under a key. Each test builds fresh puzzles, and the file
''' tests write to a temp file from Ui.TempFile that they delete at the end. Open hands back the
''' saved time through its third argument and reports a refusal through OpenError.
''' </summary>
Public Class PuzzleTests
    ''' <summary>
    ''' Top-left cell of box b, e.g. 60 for box 8.
    ''' </summary>
    Private Shared Function BoxStart(ByVal b As Integer) As Integer
        ' Cells are numbered row by row, 0 to 80, so box rows start 27 cells apart and box columns
        ' 3 apart. For example, box 4 gives 1*27 + 1*3 = 30.
        Return (b \ 3) * 27 + (b Mod 3) * 3
    End Function

    <Fact>
    Sub LinkedGridsShareCells()
        Dim cl As New Puzzle(PuzzleFormat.Clueless)
        Dim ex As New Puzzle(PuzzleFormat.Explosion)
        For n As Integer = 0 To 8
            ' Clueless: the centre box of grid n is box n of grid 10.
            cl.Grids(n).Cells(BoxStart(4) + 10).Place(n + 1)
            ' BoxStart(4)+10 = 40 is the grid's centre cell, and adding 10 (one row down, one
            ' column right) reaches the centre of any box.
            Assert.Equal(n + 1, cl.Grids(9).Cells(BoxStart(n) + 10).Digit)
            ' Explosion: the centres of grid n's boxes 0 and 8 are places 0 and 8 of box n there.
            ex.Grids(n).Cells(10).Place(n + 1)
            ' 10 and 70 are BoxStart(0)+10 and BoxStart(8)+10.
            ex.Grids(n).Cells(70).Place(9 - n)
            Assert.Equal(n + 1, ex.Grids(9).Cells(BoxStart(n)).Digit)
            ' Boxes(n).Cells(8) reaches the same kind of cell as BoxStart plus 20, through the
            ' box's own numbering.
            Assert.Equal(9 - n, ex.Grids(9).Boxes(n).Cells(8).Digit)
        Next
        ' Samurai: grid 3's corner boxes are the facing corners of grids 1, 2, 4 and 5.
        Dim sa As New Puzzle(PuzzleFormat.Samurai)
        sa.Grids(0).Cells(80).Place(1)
        sa.Grids(1).Cells(72).Place(2)
        sa.Grids(3).Cells(8).Place(3)
        sa.Grids(4).Cells(0).Place(4)
        ' Corner cells 80, 72, 8 and 0 of the outer grids appear as cells 20, 24, 56 and 60 of
        ' grid index 2, the inner corners of its four corner boxes.
        Assert.Equal({1, 2, 3, 4}, {sa.Grids(2).Cells(20).Digit, sa.Grids(2).Cells(24).Digit, sa.Grids(2).Cells(56).Digit, sa.Grids(2).Cells(60).Digit})
        ' The text numbers grids and boxes from 1, while Grids and Boxes are indexed from 0.
        Assert.Equal("SharedBox 9 in grid 1 & 1 in grid 3", sa.Grids(2).Boxes(0).Text)
    End Sub

    <Fact>
    Sub EachMoveIsUndone()
        Dim pz As New Puzzle(PuzzleFormat.Clueless)
        Dim ce As Cell = pz.Grids(9).Cells(40)
        pz.Moves.Add(ce, 6, False)
        pz.Moves.Add(ce, 0, False)
        ' With False the digit is placed, and 0 empties the cell. With True the digit's candidate
        ' is toggled instead.
        pz.Moves.Add(ce, 2, True)
        Assert.Equal("13456789", ce.Pencilmarks)
        pz.Moves.Undo()
        Assert.Equal("123456789", ce.Pencilmarks)
        pz.Moves.Undo()
        Assert.Equal(6, ce.Digit)
        pz.Moves.Undo()
        Assert.Equal(0, ce.Digit)
        ' Each Add recorded exactly one move, and each Undo removed one.
        Assert.Equal(0, pz.Moves.Count)
        ' A toggle that restores a candidate is undone by eliminating it again.
        ce.Candidates(4).Eliminated = True
        ' Candidates is indexed by digit minus 1, so index 4 is digit 5.
        pz.Moves.Add(ce, 5, True)
        pz.Moves.Undo()
        Assert.True(ce.Candidates(4).Eliminated)
    End Sub

    <Fact>
    Sub AutoPlacedFindsForcedDigits()
        Dim pz As New Puzzle(PuzzleFormat.Clueless)
        Dim gd As Grid = pz.Grids(0)
        ' 7 is open nowhere else in row 1 of grid 1, so the highlighted 7 goes to its first cell.
        For c As Integer = 1 To 8
            gd.Cells(c).Candidates(6).Eliminated = True
        Next
        ' 3 is still open elsewhere in the row, so nothing is placed.
        Assert.False(pz.Moves.AutoPlaced(gd.Cells(0), 1, 3))
        Assert.True(pz.Moves.AutoPlaced(gd.Cells(0), 1, 7))
        Assert.Equal(7, gd.Cells(0).Digit)
        ' A filled cell is refused.
        Assert.False(pz.Moves.AutoPlaced(gd.Cells(0), 1, 7))
        ' The last open candidate is placed.
        For d As Integer = 1 To 8
            gd.Cells(20).Candidates(d - 1).Eliminated = True
        Next
        ' With no highlighted digit (0), the cell's only open candidate, 9, is placed.
        Assert.True(pz.Moves.AutoPlaced(gd.Cells(20), 1, 0))
        Assert.Equal(9, gd.Cells(20).Digit)
        ' Only the two successful calls were recorded, and the refused ones added no move.
        Assert.Equal(2, pz.Moves.Count)
    End Sub

    <Fact>
    Sub SaveThenOpenBringsBackGivensMarksAndTime()
        Dim fn As String = Ui.TempFile(".clu")
        Dim pz As New Puzzle(PuzzleFormat.Explosion)
        pz.Grids(3).Cells(5).SetGiven(8)
        pz.Loaded = True
        pz.Reset()
        pz.Grids(4).Cells(7).Place(2)
        pz.Grids(8).Cells(80).Candidates(0).Eliminated = True
        pz.Save(fn, "KEY-A", 64000)
        ' The target starts as Samurai, and Open takes its format from the file.
        Dim op As New Puzzle(PuzzleFormat.Samurai)
        Dim tm As Integer
        Assert.True(op.Open(fn, "KEY-A", tm))
        Assert.Equal(PuzzleFormat.Explosion, op.Format)
        Assert.Equal(64000, tm)
        Assert.Equal(8, op.Grids(3).Cells(5).Digit)
        Assert.Equal(pz.Grids(3).Givens, op.Grids(3).Givens)
        Assert.Equal(2, op.Grids(4).Cells(7).Digit)
        ' Eliminating candidate index 0 removes 1 from the marks.
        Assert.Equal("23456789", op.Grids(8).Cells(80).Pencilmarks)
        File.Delete(fn)
    End Sub

    <Fact>
    Sub OpenShowsTheFileStateAloneOverAPlayedPuzzle()
        Dim fn As String = Ui.TempFile(".clu")
        Dim sv As New Puzzle(PuzzleFormat.Clueless)
        sv.Grids(5).Cells(0).SetGiven(4)
        sv.Loaded = True
        sv.Reset()
        sv.Save(fn, "KEY-A", 0)
        Dim pz As New Puzzle(PuzzleFormat.Clueless)
        pz.Grids(0).Cells(1).Place(7)
        pz.Grids(0).Cells(2).Candidates(3).Eliminated = True
        Dim tm As Integer
        Assert.True(pz.Open(fn, "KEY-A", tm))
        ' Open discards the moves already played and does not merge them with the file.
        Assert.Equal(0, pz.Grids(0).Cells(1).Digit)
        Assert.Equal("123456789", pz.Grids(0).Cells(2).Pencilmarks)
        Assert.Equal(4, pz.Grids(5).Cells(0).Digit)
        File.Delete(fn)
    End Sub

    <Fact>
    Sub OpenRefusesForeignUnhashedAndOtherFiles()
        Dim fn As String = Ui.TempFile(".clu")
        Dim sv As New Puzzle(PuzzleFormat.Samurai)
        sv.Grids(2).Cells(40).SetGiven(5)
        sv.Save(fn, "KEY-A", 0)
        Dim pz As New Puzzle(PuzzleFormat.Samurai)
        Dim tm As Integer
        Assert.False(pz.Open(fn, "KEY-B", tm))
        Assert.StartsWith("Only public sample files", pz.OpenError)
        Assert.Equal(0, pz.Grids(2).Cells(40).GivenDigit)
        ' Cleared so the next assertion sees only the message from the next Open.
        pz.OpenError = Nothing
        ' Removing the H= lines gets the same refusal as a wrong key.
        File.WriteAllLines(fn, File.ReadAllLines(fn).Where(Function(li) Not li.StartsWith("H=")))
        Assert.False(pz.Open(fn, "KEY-A", tm))
        Assert.StartsWith("Only public sample files", pz.OpenError)
        File.WriteAllText(fn, "Some notes" & vbLf & "X=0" & vbLf)
        Assert.False(pz.Open(fn, "KEY-A", tm))
        Assert.Equal("Not a valid Clueless file", pz.OpenError)
        File.Delete(fn)
    End Sub
End Class
