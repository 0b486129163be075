''' <summary>
''' Plays Form1 through its key handlers and single painted frames. Each test starts from Game.Play,
''' with every ghost frozen, and reads the Player module, whose fields persist from test to test.
''' </summary>
Public Class PlayTests
    <Fact>
    Sub SpaceLeadsFromTheTitleToThePreviewAndIntoPlay()
        Dim f = Start()
        Assert.Equal(Form1.State.WELCOME, State(f))
        Press(f, " "c)
        Assert.Equal(Form1.State.READY, State(f))
        Press(f, " "c)
        Assert.Equal(Form1.State.GAME, State(f))
    End Sub

    <Fact>
    Sub AnArrowKeyMovesThePlayerOneTileIn16Frames()
        Dim f = Play()
        Dim m = MazeOf(f), x = Player.PosX, y = Player.PosY
        Dim key As Keys, dx As Integer, dy As Integer
        ' Picks the first open neighbour in the order right, left, down; Up is taken when those
        ' three are walls.
        If m.maze_get(x + 1, y) <> 2 Then
            key = Keys.Right : dx = 1
        ElseIf m.maze_get(x - 1, y) <> 2 Then
            key = Keys.Left : dx = -1
        ElseIf m.maze_get(x, y + 1) <> 2 Then
            key = Keys.Down : dy = 1
        Else
            key = Keys.Up : dy = -1
        End If
        Hold(f, key)
        ' The player must advance exactly one tile in 16 frames of a held key.
        For i = 1 To 16
            Paint(f)
        Next
        Assert.Equal(New Point(x + dx, y + dy), New Point(Player.PosX, Player.PosY))
    End Sub

    <Fact>
    Sub EatingADotAPillOrAFruitScoresAndPaysOut()
        Dim f = Play()
        Dim m = MazeOf(f), score = Player.score
        ' A dot under the player is worth 1, and the cell becomes empty.
        m.maze_set(Player.PosX, Player.PosY, 1)
        Paint(f)
        Assert.Equal(score + 1, Player.score)
        Assert.Equal(0, m.maze_get(Player.PosX, Player.PosY))

        ' A pill adds 5 (from +1 to +6) and sets 15 seconds of power.
        m.maze_set(Player.PosX, Player.PosY, 3)
        Paint(f)
        Assert.Equal(score + 6, Player.score)
        Assert.Equal(15, Player.counter)

        ' Fruit code 12 adds 10 (from +6 to +16) and leaves tim at 210.
        m.maze_set(Player.PosX, Player.PosY, 12)
        Paint(f)
        Assert.Equal(score + 16, Player.score)
        Assert.Equal(210, Field(f, "tim"))
    End Sub

    <Fact>
    Sub AGhostCatchesTheUnpoweredPlayerAndIsFrozenByThePoweredOne()
        ' The same collision is tried first without power and then with 10 seconds of it.
        For Each power In {0, 10}
            Dim f = Play()
            Dim g As Mover = Field(f, "ghost")(0)
            g.counter = 0
            g.PosX = Player.PosX
            g.PosY = Player.PosY
            Player.counter = power
            ' A reason of 5 is matched by no handler, so reading 0 afterwards proves that the
            ' catch wrote it.
            Player.reason = 5
            Paint(f)
            If power = 0 Then
                Assert.Equal(Form1.State.OVER, State(f))
                Assert.Equal(0, Player.reason)
            Else
                Assert.Equal(Form1.State.GAME, State(f))
                ' When powered, the player survives and the ghost is frozen for 15 seconds.
                Assert.Equal(15, g.counter)
            End If
        Next
    End Sub

    <Fact>
    Sub TheCountdownEndsTheGameOnTheSecondAfterItReachesZero()
        Dim f = Play()
        SetField(f, "tim", 1)
        ' With fc at 59, the next frame is the one on which the countdown ticks: tim goes from 1
        ' to 0 and play goes on, and only the following tick ends the game with reason 1.
        SetField(f, "fc", 59)
        Paint(f)
        Assert.Equal(0, Field(f, "tim"))
        Assert.Equal(Form1.State.GAME, State(f))
        SetField(f, "fc", 59)
        Paint(f)
        Assert.Equal(Form1.State.OVER, State(f))
        Assert.Equal(1, Player.reason)
    End Sub

    <Fact>
    Sub EscapeSurrendersAndSpaceReturnsToTheTitle()
        Dim f = Play()
        ' ChrW(27) is the Escape character.
        Press(f, ChrW(27))
        Assert.Equal(Form1.State.OVER, State(f))
        Assert.Equal(99, Player.reason)
        Press(f, " "c)
        Assert.Equal(Form1.State.WELCOME, State(f))
    End Sub

    <Fact>
    Sub ANewMazeOnThePreviewGetsThePlayerAndFourPills()
        Dim f = Start()
        Press(f, " "c)
        For i = 1 To 5
            ' On the preview, any key other than SPACE or ESC must rebuild the maze, put the
            ' player on an open tile and place exactly four pills (code 3).
            Press(f, "n"c)
            Assert.Equal(Form1.State.READY, State(f))
            Assert.NotEqual(2, MazeOf(f).maze_get(Player.PosX, Player.PosY))
            Assert.Equal(4, MazeOf(f).maze_count(3))
        Next
    End Sub
End Class
