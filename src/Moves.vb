''' <summary>
''' Keeps a stack of applied Move objects, newest last, so Undo pops and reverses them one at a
''' time. AutoPlaced tries to fill an empty cell without user input. It first checks whether the
''' selected digit fits only this cell within a house belonging to grid gn. It then checks whether
''' the cell has a single candidate left. Either way the placement is pushed as an ordinary Move, so
''' it can be undone like any other.
''' </summary>
Public Class Moves
    Private Items As New ArrayList
    Public ReadOnly Property Count() As Integer
        Get
            Return Me.Items.Count
        End Get
    End Property
    Public Sub Clear()
        Me.Items.Clear()
    End Sub
    Public Sub Add(ByVal ce As Cell, ByVal dg As Integer, ByVal toggle As Boolean)
        Me.Items.Add(New Move(ce, dg, toggle))
    End Sub

    Public Function AutoPlaced(ByVal ce As Cell, ByVal gn As Integer, ByVal selDigit As Integer) As Boolean
        Dim n As Integer = 0

        ' A cell that already holds a digit is never auto-placed.
        If ce.Digit > 0 Then Return False

        ' check autoplacement based on 3x3 grid of currently elected digit
        If selDigit > 0 Then
            Dim ca As Candidate = ce.Candidates(selDigit - 1)
            If Not ca.Eliminated Then
                For Each ho As House In ce.Houses
                    ' housecheck only for current grid or region houses
                    If (ho.GridA = gn) Or (ho.GridB = gn) Then
                        ' n starts as the candidate digit and drops to 0 as soon as another cell
                        ' of the house still allows it.
                        n = ca.Digit
                        ' check amongst cells in house
                        For Each cd As Cell In ho.Cells
                            If (cd.GlobalID <> ce.GlobalID) Then
                                If Not cd.Candidates(ca.Digit - 1).Eliminated Then
                                    n = 0
                                    Exit For
                                End If
                            End If
                        Next
                        ' add move if placement found
                        If n > 0 Then
                            Me.Items.Add(New Move(ce, n, False))
                            Return True
                        End If
                    End If
                Next
            End If
        End If

        'check auto placement based on last candidate
        For Each ca As Candidate In ce.Candidates
            ' On reaching this loop n is 0, so it records the first open candidate. A second open
            ' one means the cell is not forced; with 3 and 7 open, the function returns False at
            ' 7.
            If Not ca.Eliminated Then
                If n > 0 Then Return False
                n = ca.Digit
            End If
        Next
        ' Every candidate eliminated leaves n at 0 and nothing is placed.
        If n = 0 Then Return False
        Me.Items.Add(New Move(ce, n, False))
        Return True
    End Function

    Public Sub Undo()
        If Me.Items.Count = 0 Then Return
        ' The newest move is reversed before it is removed, so each earlier move meets the cell
        ' state it was applied to.
        Dim mv As Move = CType(Me.Items(Me.Items.Count - 1), Move)
        mv.Undo()
        Me.Items.RemoveAt(Me.Items.Count - 1)
    End Sub
End Class
