''' <summary>
''' Builds one 9x9 grid of 81 cells with nine rows, columns and boxes. In multi-grid formats it
''' takes some boxes or cells from grids of the same puzzle that are already built. The constructor
''' picks the layout by format and grid index. AddBox takes over a whole box and hands its nine
''' cells to AddCell, which links each cell into this grid's row and column, and for Explosion its
''' box. A shared cell is one object in every grid that holds it.
''' </summary>
Public Class Grid
    Private Const mxu As Integer = 8
    Public Index As Integer
    Public Format As PuzzleFormat
    Public Rows(mxu) As House
    Public Colums(mxu) As House
    Public Boxes(mxu) As House
    Public Cells(80) As Cell
    ''' <summary>
    ''' Each cell's given digit, in index order, row by row.
    ''' </summary>
    Public ReadOnly Property Givens As String
        Get
            Dim gv As String = String.Empty
            For Each ce As Cell In Cells
                gv &= ce.GivenDigit.ToString
            Next
            Return gv
        End Get
    End Property
    Public Function GetPencilmarks(ByVal rx As Integer) As String
        Dim rp As String = String.Empty
        For Each ce As Cell In Rows(rx).Cells
            If rp.Length > 0 Then rp &= " "
            rp &= ce.Pencilmarks
        Next
        Return rp
    End Function
    ''' <summary>
    ''' Grids read through pz.Grids must already exist; Samurai grid 2 reads grids 0, 1, 3 and 4.
    ''' </summary>
    Public Sub New(pz As Puzzle, ix As Integer)
        Index = ix
        Format = pz.Format
        For n As Integer = 0 To mxu
            Rows(n) = New House(HouseType.Row, n, Me)
            Colums(n) = New House(HouseType.Column, n, Me)
        Next
        Select Case Format
            Case PuzzleFormat.Clueless
                ' Grids 0 to 8 stand alone; a later grid builds box n from the centre box of grid
                ' n.
                If Index < 9 Then
                    For n As Integer = 0 To mxu
                        Boxes(n) = New House(HouseType.Box, n, Me)
                    Next
                    For n As Integer = 0 To 80
                        Cells(n) = New Cell(Me, n)
                    Next
                Else
                    For n As Integer = 0 To mxu
                        Call AddBox(pz.Grids(n), 4, n)
                    Next
                End If
            Case PuzzleFormat.Explosion
                For n As Integer = 0 To mxu
                    Boxes(n) = New House(HouseType.Box, n, Me)
                Next
                If Index < 9 Then
                    For n As Integer = 0 To 80
                        Cells(n) = New Cell(Me, n)
                    Next
                Else
                    For n As Integer = 0 To mxu
                        ' rx is the top-left cell of box n, e.g. n = 4 gives 27 + 3 = 30; cells
                        ' 10, 13 ... 70 are the centres of grid n's boxes.
                        Dim rx As Integer = (n \ 3) * 27 + (n Mod 3) * 3
                        Call AddCell(pz.Grids(n).Cells(10), rx)
                        Call AddCell(pz.Grids(n).Cells(13), rx + 1)
                        Call AddCell(pz.Grids(n).Cells(16), rx + 2)
                        Call AddCell(pz.Grids(n).Cells(37), rx + 9)
                        Call AddCell(pz.Grids(n).Cells(40), rx + 10)
                        Call AddCell(pz.Grids(n).Cells(43), rx + 11)
                        Call AddCell(pz.Grids(n).Cells(64), rx + 18)
                        Call AddCell(pz.Grids(n).Cells(67), rx + 19)
                        Call AddCell(pz.Grids(n).Cells(70), rx + 20)
                    Next
                End If
            Case PuzzleFormat.Samurai
                ' The centre grid owns boxes 1, 3, 4, 5 and 7 and takes each corner box from an
                ' outer grid.
                If Index = 2 Then
                    Boxes(1) = New House(HouseType.Box, 1, Me)
                    Boxes(3) = New House(HouseType.Box, 3, Me)
                    Boxes(4) = New House(HouseType.Box, 4, Me)
                    Boxes(5) = New House(HouseType.Box, 5, Me)
                    Boxes(7) = New House(HouseType.Box, 7, Me)
                    For n As Integer = 0 To 80
                        ' e.g. cell 60 is row 6, column 6, giving box 2*3 + 2 = 8, a corner left
                        ' to AddBox.
                        Dim bx As Integer = ((n \ 9) \ 3) * 3 + (n Mod 9) \ 3
                        If bx = 1 Or bx = 3 Or bx = 4 Or bx = 5 Or bx = 7 Then Cells(n) = New Cell(Me, n)
                    Next
                    Call AddBox(pz.Grids(0), 8, 0)
                    Call AddBox(pz.Grids(1), 6, 2)
                    Call AddBox(pz.Grids(3), 2, 6)
                    Call AddBox(pz.Grids(4), 0, 8)
                Else
                    For n As Integer = 0 To mxu
                        Boxes(n) = New House(HouseType.Box, n, Me)
                    Next
                    For n As Integer = 0 To 80
                        Cells(n) = New Cell(Me, n)
                    Next
                End If
        End Select
    End Sub
    ''' <summary>
    ''' The House object itself is reused, so its Cells array already lists the cells handed over
    ''' below.
    ''' </summary>
    Private Sub AddBox(gd As Grid, bxf As Integer, bxt As Integer)
        Boxes(bxt) = gd.Boxes(bxf)
        Boxes(bxt).Share(bxt, Me)
        ' e.g. bxf = 8 gives 2*27 + 2*3 = 60; offsets 0, 1, 2, 9 ... 20 cover its 3x3 block.
        Dim rx As Integer = (bxf \ 3) * 27 + (bxf Mod 3) * 3
        Dim cx As Integer = (bxt \ 3) * 27 + (bxt Mod 3) * 3
        Call AddCell(gd.Cells(rx), cx)
        Call AddCell(gd.Cells(rx + 1), cx + 1)
        Call AddCell(gd.Cells(rx + 2), cx + 2)
        Call AddCell(gd.Cells(rx + 9), cx + 9)
        Call AddCell(gd.Cells(rx + 10), cx + 10)
        Call AddCell(gd.Cells(rx + 11), cx + 11)
        Call AddCell(gd.Cells(rx + 18), cx + 18)
        Call AddCell(gd.Cells(rx + 19), cx + 19)
        Call AddCell(gd.Cells(rx + 20), cx + 20)
    End Sub
    Private Sub AddCell(ce As Cell, ix As Integer)
        Cells(ix) = ce
        Dim r As Integer = ix \ 9
        Dim c As Integer = ix Mod 9
        ' e.g. ix = 59 gives row 6, column 5, box 7, position 2.
        Dim b As Integer = (r \ 3) * 3 + (c \ 3)
        Dim n As Integer = (r Mod 3) * 3 + (c Mod 3)
        ce.CentralIndex = ix
        ce.IsShared = True
        Rows(r).Cells(c) = ce
        ' Slots 3 to 5 take this grid's houses; the other slots stay unchanged.
        ce.Houses(3) = Rows(r)
        Colums(c).Cells(r) = ce
        ce.Houses(4) = Colums(c)
        ' Other formats get whole boxes through AddBox, so only Explosion links the box here.
        If Format = PuzzleFormat.Explosion Then
            Boxes(b).Cells(n) = ce
            ce.Houses(5) = Boxes(b)
        End If
    End Sub
    Public Sub Reset()
        For Each ce As Cell In Cells
            Call ce.Reset()
        Next
    End Sub
    ''' <summary>
    ''' Cells whose given digit is not positive are skipped.
    ''' </summary>
    Public Sub Reload()
        For Each ce As Cell In Cells
            If ce.GivenDigit > 0 Then Call ce.Place(ce.GivenDigit)
        Next
    End Sub
End Class
