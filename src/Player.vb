''' <summary>
''' The one player: tile, pixel offset, direction, seconds of power left (counter), score, lives and
''' why the game ended (reason: 0 caught by a ghost, 1 time up, 99 surrendered).
''' </summary>
Public Module Player
    Public PosX As Integer, PosY As Integer
    Public OffsetX As Integer, OffsetY As Integer
    Public DirX As Integer, DirY As Integer
    Public counter As Integer
    Public score As Integer
    Public lives As Integer
    Public reason As Integer

    ''' <summary>
    ''' Puts the player at rest on his tile with no power left. The score is kept.
    ''' </summary>
    Sub clear()
        OffsetX = 0 : OffsetY = 0
        DirX = 0 : DirY = 0
        counter = 0
    End Sub
End Module
