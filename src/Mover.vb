''' <summary>
''' A ghost: its tile, its pixel offset toward the next tile, its direction and the seconds it stays
''' frozen after being eaten.
''' </summary>
Public Class Mover
    Public PosX As Integer, PosY As Integer
    Public OffsetX As Integer, OffsetY As Integer
    Public DirX As Integer, DirY As Integer
    Public counter As Integer
End Class
