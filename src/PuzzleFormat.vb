''' <summary>
''' The puzzle layouts, in the order of the X= line of .clu files (X=0, 1 and 2).
''' </summary>
Public Enum PuzzleFormat
    Clueless
    Explosion
    Samurai
End Enum
