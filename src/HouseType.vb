''' <summary>
''' House.Text prints the name, so a box taken over by a second grid reads as SharedBox.
''' </summary>
Public Enum HouseType
    Row
    Column
    Box
    SharedBox
End Enum
