''' <summary>
''' Names a row, column or box of a grid, using 1-based numbers in its text. Share turns a box into
''' a SharedBox and records a second grid and box number. GridB stays 0 until then, and Text adds
''' the second part only when it is set.
''' </summary>
Public Class House
    Private Const mxu As Integer = 8
    Public Type As HouseType
    Public GridA As Integer
    Public NumberA As Integer
    Public GridB As Integer
    Public NumberB As Integer
    Public Cells(mxu) As Cell
    Public ReadOnly Property Text As String
        Get
            Dim ht As String = Type.ToString & " " & NumberA.ToString & " in grid " & GridA.ToString
            If GridB > 0 Then ht &= " & " & NumberB.ToString & " in grid " & GridB.ToString
            Return ht
        End Get
    End Property
    Public Sub New(tp As HouseType, ix As Integer, gd As Grid)
        GridA = gd.Index + 1
        Type = tp
        NumberA = ix + 1
        GridB = 0
        NumberB = 0
    End Sub
    Public Sub Share(ix As Integer, gd As Grid)
        GridB = gd.Index + 1
        Type = HouseType.SharedBox
        NumberB = ix + 1
    End Sub
End Class
