''' <summary>
''' One square of a grid. A cell shared by two grids is one object in both, so a change shows in
''' each of them.
''' </summary>
Public Class Cell
    Private Shared NextID As Integer = 0
    Public GlobalID As Integer
    Public CentralIndex As Integer
    Public IsShared As Boolean = False
    Public GivenDigit As Integer = 0
    Public Digit As Integer = 0
    Public Candidates(8) As Candidate
    ''' <summary>
    ''' Slots 0 to 2 are the row, column and box of the first grid. Slots 3 to 5 start as copies of
    ''' them, and Grid.AddCell points them at a second grid's houses.
    ''' </summary>
    Public Houses(5) As House
    Public Sub New(ByVal gd As Grid, ByVal ix As Integer)
        NextID += 1
        Me.GlobalID = NextID
        For n As Integer = 0 To 8
            Me.Candidates(n) = New Candidate(n + 1)
        Next
        ' The same numbering as Grid.AddCell, e.g. ix = 40 gives row 4, column 4, box 4, place 4.
        Dim r As Integer = ix \ 9
        Dim c As Integer = ix Mod 9
        Dim b As Integer = (r \ 3) * 3 + (c \ 3)
        Dim n3 As Integer = (r Mod 3) * 3 + (c Mod 3)
        gd.Rows(r).Cells(c) = Me
        gd.Colums(c).Cells(r) = Me
        gd.Boxes(b).Cells(n3) = Me
        Me.Houses(0) = gd.Rows(r)
        Me.Houses(1) = gd.Colums(c)
        Me.Houses(2) = gd.Boxes(b)
        Me.Houses(3) = gd.Rows(r)
        Me.Houses(4) = gd.Colums(c)
        Me.Houses(5) = gd.Boxes(b)
    End Sub
    Public Sub SetGiven(ByVal dg As Integer)
        Me.GivenDigit = dg
    End Sub
    ''' <summary>
    ''' A placed digit is the cell's only open candidate.
    ''' </summary>
    Public Sub Place(ByVal dg As Integer)
        Me.Digit = dg
        For Each ca As Candidate In Me.Candidates
            ca.Eliminated = (ca.Digit <> dg)
        Next
    End Sub
    ''' <summary>
    ''' Empties the cell and opens all nine candidates again, as Reset does.
    ''' </summary>
    Public Sub Clear()
        Me.Reset()
    End Sub
    Public Sub Reset()
        Me.Digit = 0
        For Each ca As Candidate In Me.Candidates
            ca.Eliminated = False
        Next
    End Sub
    Public Function CanToggle(ByVal dg As Integer) As Boolean
        If Me.Digit > 0 Then Return False
        Return dg >= 1 And dg <= 9
    End Function
    ''' <summary>
    ''' A placed digit as one character, else the open candidates in order, such as "129".
    ''' </summary>
    Public ReadOnly Property Pencilmarks As String
        Get
            If Me.Digit > 0 Then Return Me.Digit.ToString
            Dim pm As String = String.Empty
            For Each ca As Candidate In Me.Candidates
                If Not ca.Eliminated Then pm &= ca.Digit.ToString
            Next
            Return pm
        End Get
    End Property
End Class
