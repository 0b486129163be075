''' <summary>
''' Tests Maze.create on a bare Maze and Maze.cheat through a played Form1. The first test
''' overwrites the grid between two builds, then checks every cell for the outer wall, corridor
''' width, the four open corners and reachability from (1,1). The second runs single frames through
''' Game.Paint to see a cleared level advance and a caught player restart on level 1.
''' </summary>
Public Class MazeTests
    <Fact>
    Sub CreateBuildsAWalledJoinedDottedMazeAnewEachTime()
        Dim m As New Maze
        m.create()
        ' Clone keeps a snapshot of the first maze, so the later comparison is not against the
        ' same array.
        Dim first = DirectCast(m.txtmaze.Clone(), Integer())
        For i = 0 To 284
            ' Filling every cell with fruit code 12 means the range checks below fail unless the
            ' second create rewrites each cell.
            m.txtmaze(i) = 12
        Next
        m.create()
        Assert.NotEqual(first, m.txtmaze)

        For y = 0 To 14
            For x = 0 To 18
                If x = 0 Or y = 0 Or x = 18 Or y = 14 Then
                    Assert.Equal(2, m.maze_get(x, y))
                Else
                    ' Inside the ring a fresh maze holds only dots and walls, with no empty cell,
                    ' pill or fruit.
                    Assert.Contains(m.maze_get(x, y), {1, 2})
                End If
                If x < 18 And y < 14 Then
                    ' corridors are one tile wide: no open square of four
                    Assert.Contains(2, {m.maze_get(x, y), m.maze_get(x + 1, y), m.maze_get(x, y + 1), m.maze_get(x + 1, y + 1)})
                End If
            Next
        Next
        ' These are the odd-column, odd-row cells nearest each corner, and carve must have opened
        ' them all.
        For Each c In {New Point(1, 1), New Point(17, 1), New Point(1, 13), New Point(17, 13)}
            Assert.Equal(1, m.maze_get(c.X, c.Y))
        Next

        Dim reached As New HashSet(Of Integer), todo As New Stack(Of Integer)
        ' Flood fill from cell (1,1), index 20; the steps of 19 and 1 move a row or a column. No
        ' bounds check is needed because the wall ring asserted above stops the fill first.
        todo.Push(1 * 19 + 1)
        While todo.Count > 0
            Dim i = todo.Pop()
            ' HashSet.Add returns False for a cell already reached, so each open cell is expanded
            ' once.
            If m.txtmaze(i) <> 2 AndAlso reached.Add(i) Then
                For Each d In {-19, 19, -1, 1}
                    todo.Push(i + d)
                Next
            End If
        End While
        ' Every non-wall cell must be reached: 285 cells minus the walls.
        Assert.Equal(285 - m.maze_count(2), reached.Count)
    End Sub

    <Fact>
    Sub CheatLeavesOneDotAndEatingItClearsTheLevel()
        Dim f = Play()
        Press(f, "c"c)
        Dim m = MazeOf(f)
        Assert.Equal(1, m.maze_count(1))

        ' The remaining dot's index i lies at column i Mod 19, row i \ 19; for example, 40 gives
        ' (2,2).
        Dim last = Array.IndexOf(m.txtmaze, 1)
        Player.PosX = last Mod 19
        Player.PosY = last \ 19
        Dim score = Player.score
        Paint(f)
        ' One frame on the last dot is expected to reach level 2 with tim at 200 and the score up
        ' by 1 for the dot plus 200, still in play, on a fresh maze full of dots.
        Assert.Equal(2, Field(f, "level"))
        Assert.Equal(200, Field(f, "tim"))
        Assert.Equal(score + 1 + 200, Player.score)
        Assert.Equal(Form1.State.GAME, State(f))
        Assert.True(m.maze_count(1) > 1)

        ' caught in the frame that eats the last dot: the next game starts on level 1
        Press(f, "c"c)
        last = Array.IndexOf(m.txtmaze, 1)
        Player.PosX = last Mod 19
        Player.PosY = last \ 19
        ' The ghost field comes back as Object, so this index is late-bound; a counter of 0
        ' unfreezes the ghost.
        Dim g As Mover = Field(f, "ghost")(0)
        g.counter = 0
        g.PosX = Player.PosX
        g.PosY = Player.PosY
        Paint(f)
        Assert.Equal(Form1.State.OVER, State(f))
        ' Three spaces go from OVER to WELCOME, to READY and into GAME, and the next frame must
        ' show level 1 again.
        For Each c In "   "
            Press(f, c)
        Next
        Paint(f)
        Assert.Equal(1, Field(f, "level"))
    End Sub
End Class
