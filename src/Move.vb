''' <summary>
''' Applies one user action to a cell as soon as it is constructed and records enough to reverse it.
''' A toggle flips the digit's candidate between eliminated and restored. A positive digit places
''' it. A zero digit clears the cell after saving the digit it held. Exactly one flag is set, and
''' Undo reads it to do the opposite step on the same cell.
''' </summary>
Public Class Move
    Private Cell As Cell
    Private Digit As Integer
    Private IsPlacement As Boolean = False
    Private IsClearing As Boolean = False
    Private IsEliminate As Boolean = False
    Private IsRestore As Boolean = False
    Public Sub New(ByVal ce As Cell, ByVal dg As Integer, ByVal toggle As Boolean)
        Me.Cell = ce
        Me.Digit = dg
        If toggle Then
            Dim c As Candidate = ce.Candidates(dg - 1)
            If c.Eliminated Then
                c.Eliminated = False
                Me.IsRestore = True
            Else
                c.Eliminated = True
                Me.IsEliminate = True
            End If
        Else
            If dg > 0 Then
                ce.Place(dg)
                Me.IsPlacement = True
            Else
                ' The old digit is captured before Clear wipes it, so Undo can place it back.
                Me.Digit = ce.Digit
                ce.Clear()
                Me.IsClearing = True
            End If
        End If
    End Sub
    Public Sub Undo()
        If Me.IsPlacement Then
            Me.Cell.Clear()
        End If
        If Me.IsClearing Then
            Me.Cell.Place(Me.Digit)
        End If
        If Me.IsEliminate Then
            Me.Cell.Candidates(Me.Digit - 1).Eliminated = False
        End If
        If Me.IsRestore Then
            Me.Cell.Candidates(Me.Digit - 1).Eliminated = True
        End If
    End Sub
End Class
