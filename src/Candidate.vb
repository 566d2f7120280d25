''' <summary>
''' One pencil mark of a cell: digit 1 to 9, open until eliminated.
''' </summary>
Public Class Candidate
    Public Digit As Integer
    Public Eliminated As Boolean = False
    Public Sub New(ByVal dg As Integer)
        Me.Digit = dg
    End Sub
End Class
