''' <summary>
''' Runs a maze-chase game in a fixed 640x480 window: a 15 ms timer only invalidates the form, and
''' the Paint handler both draws and advances the game, so each repaint in the GAME state is one
''' simulation step. The key handlers move gamestate from WELCOME to READY, GAME and OVER, and Paint
''' disables the timer in WELCOME, READY and OVER, which is why those screens repaint only through
''' explicit Invalidate calls and why starting play re-enables the timer. The maze is a flat array
''' of tile codes (0 empty, 1 dot, 2 wall, 3 power tablet, 10 to 13 fruit) read as 15 rows of 19
''' tiles, each 32 px, drawn 16 px from the left edge. The player and four ghosts each hold a tile
''' position plus a pixel offset, and they choose new directions only when both offsets are zero,
''' that is, exactly on a tile.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Screens the form moves through; Form1_Paint picks what to draw from the current value, and
    ''' the key handlers change it through setstate.
    ''' </summary>
    Public Enum State
        WELCOME
        READY
        GAME
        COMPLETE
        OVER
    End Enum

    Private gamestate As State = State.WELCOME
    ''' <summary>
    ''' End-of-frame outcome collected during draw_game: 2 is level cleared, 3 is caught by a ghost,
    ''' 4 is time ran out, and 0 is keep playing. Later checks overwrite earlier ones in the same
    ''' frame, so a catch beats a clear and a timeout beats both.
    ''' </summary>
    Private ext = 0
    Private done = False

    Private spacedown = 0
    Private escape = 0
    ''' <summary>
    ''' Set when the last plain dot is eaten and consumed at the end of the same draw_game call.
    ''' </summary>
    Private levelclear = False
    ''' <summary>
    ''' Frame counter for draw_game. Every 60 frames it wraps to 0 and the slow counters advance:
    ''' power time, ghost stun, the clock and the fruit roll. It also drives the power-tablet blink.
    ''' </summary>
    Private fc = 0
    ''' <summary>
    ''' Remaining time. It starts at 200 per level, gains 10 per fruit and drops by 1 every 60
    ''' frames. When it is already 0 at one of those ticks, the game ends.
    ''' </summary>
    Private tim = 0
    Private level = 0

    ''' <summary>
    ''' Cached display text, refreshed only when the value changes. Str gives positive numbers a
    ''' leading space, and the centering arithmetic counts that space too.
    ''' </summary>
    Private score_str As String
    Private time_str As String
    Private level_str As String

    ''' <summary>
    ''' Held-key flags: KeyDown sets them and KeyUp clears them. draw_game reads them only when the
    ''' player is exactly on a tile.
    ''' </summary>
    Private up = False
    Private down = False
    Private myleft = False
    Private myright = False
    Private fire = False

    ''' <summary>
    ''' Indexed by tile code, so draw_maze can use a tile value directly: 1 dot, 2 wall, 3 power
    ''' tablet, 10 to 13 fruit. Slots 5 and 7 are the normal and powered player, and 6 is the small
    ''' wall for the mini maze.
    ''' </summary>
    Private spriteno(20) As Bitmap
    ''' <summary>
    ''' Slots 0 to 3 are the four ghosts' own sprites; slot 4 is drawn for any ghost whose counter
    ''' is nonzero.
    ''' </summary>
    Private ghost_sprite(20) As Bitmap
    Private ghost(3) As Mover

    Private mymaze As Maze = New Maze
    Private mytitles As Titles = New Titles
    Private Timer1 As New System.Windows.Forms.Timer
    Private myfont = New Font("Verdana", 12)
    Private mybrush = New SolidBrush(Color.Yellow)

    ''' <summary>
    ''' Direction codes tried by ghost_update: 1 up, 2 right, 3 down, 4 left. jumble shuffles them
    ''' in place, so the order carries over between calls.
    ''' </summary>
    Private order() = {1, 2, 3, 4}

    '*****************************************************************************
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Sets up the window, loads the embedded images, builds the first maze and positions, then
        ' starts the frame timer.
        Me.Text = "Pac-Man : Infinity"
        Me.ClientSize = New Size(640, 480)
        Me.BackColor = Color.Black
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False

        ' Every tick redraws the whole client area, so double buffering keeps the frame from
        ' flickering.
        Me.DoubleBuffered = True

        Dim i As Integer, arr() As String, j As Integer

        ' The ghosts must exist before ghost_add writes their positions.
        For i = 0 To UBound(ghost)
            ghost(i) = New Mover
        Next

        'create bitmaps for game items
        arr = New String() {"", _
                            "dot.png", _
                            "block.png", _
                            "bigdot.png", "", _
                            "pac.png", _
                            "block_sml.png", _
                            "pac_red.png", "", "", _
                            "cherry.png", "green_apple.png", "red_apple.png", "strawberry.png"}

        ' Empty names are skipped, which leaves those slots as Nothing but keeps each file at the
        ' index that matches its tile code. Each Bitmap loads an embedded resource found next to
        ' Form1's type.
        For j = 0 To UBound(arr)
            If Len(arr(j)) > 0 Then
                spriteno(j) = New Bitmap(Me.GetType(), arr(j))
            End If
        Next

        ' create bitmaps for ghosts
        arr = New String() {"ghost.png", "ghost2.png", "ghost3.png", "ghost4.png", "ghost_dead.png"}

        For j = 0 To UBound(arr)
            If Len(arr(j)) > 0 Then
                ghost_sprite(j) = New Bitmap(Me.GetType(), arr(j))
            End If
        Next

        ' Seeds Rnd, so mazes, spawn points, tablets and fruit differ on each run.
        Randomize()

        ' The maze must be built first, because player_add looks for non-wall tiles and turns
        ' random dots into power tablets.
        mymaze.create()

        ghost_add()
        player_add()

        ' Timer1 is created in code rather than with WithEvents, so its Tick handler is attached
        ' here.
        AddHandler Timer1.Tick, AddressOf Timer1_Tick
        Timer1.Interval = 15
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Opens an Intro window modelessly once the main form is visible; the game form keeps running
    ''' underneath it.
    ''' </summary>
    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim mysplash As Intro = New Intro
        mysplash.Show()
    End Sub

    '*****************************************************************************
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only requests a repaint; all drawing and game logic run in Form1_Paint.
        Invalidate()
    End Sub

    '*****************************************************************************
    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        ' WELCOME, READY and OVER are static screens, so each one turns the timer off after
        ' drawing once. GAME leaves it running, and other values draw nothing.
        Select Case gamestate
            Case State.WELCOME
                mytitles.welcome(e)
                Timer1.Enabled = False

            Case State.READY
                mytitles.ready(e)
                draw_mini_maze(e)
                Timer1.Enabled = False

            Case State.OVER
                draw_maze(e)
                ghost_draw(e)

                Dim p1, p2 As Integer

                ' Tiles are 32 px, and the maze is shifted 16 px right.
                p1 = 16 + Player.PosX * 32 + Player.OffsetX
                p2 = Player.PosY * 32 + Player.OffsetY

                ' On the game-over screen a still-powered player keeps the powered sprite.
                If Player.counter = 0 Then
                    e.Graphics.DrawImage(spriteno(5), p1, p2)
                Else
                    e.Graphics.DrawImage(spriteno(7), p1, p2)
                End If

                ' Player.reason chooses the message: 0 for caught, 1 for out of time, 99 for
                ' surrender via Escape.
                mytitles.DrawGameOverScreen(Player.reason, e)
                Timer1.Enabled = False

            Case State.GAME
                draw_game(e)

            Case Else

        End Select

    End Sub

    ' *************************************************************

    Private Sub draw_game(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Draws the frame first and then advances the simulation one step, so the picture shows
        ' the state from before this step. Outcomes are gathered in ext and applied at the end.
        draw_maze(e)
        ghost_draw(e)

        Dim p1, p2 As Integer

        p1 = 16 + Player.PosX * 32 + Player.OffsetX
        p2 = Player.PosY * 32 + Player.OffsetY

        ' Counter 0 shows the normal sprite and 5 or more the powered one. From 1 to 4 it blinks,
        ' showing normal for fc 0 to 14 and powered for 15 to 59 of each 60 frames. Example:
        ' counter 3 with fc 20 shows the powered sprite.
        If Player.counter = 0 Then
            e.Graphics.DrawImage(spriteno(5), p1, p2)
        ElseIf Player.counter < 5 Then

            If fc < 15 Then
                e.Graphics.DrawImage(spriteno(5), p1, p2)
            Else
                e.Graphics.DrawImage(spriteno(7), p1, p2)
            End If

        Else
            e.Graphics.DrawImage(spriteno(7), p1, p2)

        End If

        ' Centers text in a 100 px column, assuming 8 px per character. "Level" is 5 characters,
        ' so (100 - 40) >> 1 gives 30.
        Dim i As Integer = (100 - Len("Level") * 8) >> 1

        e.Graphics.DrawString("Level", myfont, mybrush, 0 + i, 0)
        i = (100 - Len(level_str) * 8) >> 1
        e.Graphics.DrawString(level_str, myfont, mybrush, 0 + i, 14)



        ' Centered across the full 640 px width. "Score" gives (640 - 40) / 2 = 300.
        e.Graphics.DrawString("Score", myfont, mybrush, (640 - (Len("Score") * 8)) / 2, 0)
        e.Graphics.DrawString(score_str, myfont, mybrush, (640 - (Len(score_str) * 8)) / 2, 14)


        ' The time column is the rightmost 100 px, from 540 to 640.
        i = (100 - Len("Time") * 8) >> 1
        e.Graphics.DrawString("Time", myfont, mybrush, 540 + i, 0)
        i = (100 - Len(time_str) * 8) >> 1
        e.Graphics.DrawString(time_str, myfont, mybrush, 540 + i, 14)

        ' Ghosts move before the player, and collide runs after both have moved.
        ghost_update()

        ' Turning, eating and wall checks happen only when the player sits exactly on a tile.
        If Player.OffsetX = 0 And Player.OffsetY = 0 Then
            If Player.DirX <> 0 Then
                ' At a junction, where a side tile is not a wall, the current direction is
                ' dropped. The key checks below then pick the new one, so without a held key the
                ' player stops there.
                If mymaze.maze_get(Player.PosX, Player.PosY - 1) <> 2 Or mymaze.maze_get(Player.PosX, Player.PosY + 1) <> 2 Then
                    Player.DirX = 0
                End If
            End If
            If Player.DirY <> 0 Then
                If mymaze.maze_get(Player.PosX - 1, Player.PosY) <> 2 Or mymaze.maze_get(Player.PosX + 1, Player.PosY) <> 2 Then
                    Player.DirY = 0
                End If
            End If

            ' Only code 1 counts toward clearing the level. Tablets and fruit left on the board do
            ' not block the clear.
            If mymaze.maze_get(Player.PosX, Player.PosY) = 1 Then
                mymaze.maze_set(Player.PosX, Player.PosY, 0)
                Player.score += 1
                If mymaze.maze_count(1) = 0 Then
                    levelclear = True
                End If
            End If

            If mymaze.maze_get(Player.PosX, Player.PosY) = 3 Then
                mymaze.maze_set(Player.PosX, Player.PosY, 0)
                ' Adds 15 power ticks. The counter drops by 1 every 60 frames, so tablets eaten
                ' close together stack.
                Player.counter += 15
                Player.score += 5
            End If

            ' Fruit codes 10 to 13 all score 10 and add 10 to the clock.
            If mymaze.maze_get(Player.PosX, Player.PosY) >= 10 And mymaze.maze_get(Player.PosX, Player.PosY) <= 13 Then
                mymaze.maze_set(Player.PosX, Player.PosY, 0)
                Player.score += 10
                tim += 10
            End If


            score_str = Str(Player.score)

            ' A wall straight ahead stops the player on this tile.
            If mymaze.maze_get(Player.PosX + Player.DirX, Player.PosY + Player.DirY) = 2 Then
                Player.DirX = 0
                Player.DirY = 0
            End If

            ' The keys are tested left, right, up, down, and each later match overrides the
            ' earlier ones. Holding up and left at an open corner therefore moves up.
            If myleft = True And mymaze.maze_get(Player.PosX - 1, Player.PosY) <> 2 Then
                Player.DirY = 0 : Player.DirX = -1
            End If
            If myright = True And mymaze.maze_get(Player.PosX + 1, Player.PosY) <> 2 Then
                Player.DirY = 0 : Player.DirX = 1
            End If
            If up = True And mymaze.maze_get(Player.PosX, Player.PosY - 1) <> 2 Then
                Player.DirX = 0 : Player.DirY = -1
            End If
            If down = True And mymaze.maze_get(Player.PosX, Player.PosY + 1) <> 2 Then
                Player.DirX = 0 : Player.DirY = 1
            End If

        End If

        ' The player moves 2 px per frame, so a 32 px tile takes 16 frames. Starting from 0, the
        ' offset reaches exactly +32 or -32, which the tests below rely on.
        Player.OffsetX += Player.DirX * 2
        Player.OffsetY += Player.DirY * 2

        ' Crossing a full tile moves the tile position and resets the offset to 0, which makes the
        ' next frame a decision frame.
        If Player.OffsetX = 32 Or Player.OffsetX = -32 Then
            Player.PosX += Player.DirX
            Player.OffsetX = 0
        End If
        If Player.OffsetY = 32 Or Player.OffsetY = -32 Then
            Player.PosY += Player.DirY
            Player.OffsetY = 0
        End If

        If levelclear = True Then
            ext = 2
        End If

        ' A catch runs after the clear check and overwrites ext, so dying on the frame the last
        ' dot is eaten ends the game.
        If collide() = 1 Then
            ext = 3
        End If

        fc += 1

        If fc = 60 Then
            fc = 0

            If Player.counter > 0 Then
                Player.counter -= 1
            End If

            For i = 0 To UBound(ghost)
                If ghost(i).counter > 0 Then
                    ghost(i).counter -= 1
                End If
            Next

            ' Int(Rnd() * 10) = 1 gives a 1-in-10 chance of a fruit attempt every 60 frames.
            If Int(Rnd() * 10) = 1 Then
                fruit_add()
            End If

            ' The clock ends the game one tick after it shows 0. It goes 1, then 0, and the next
            ' tick sets ext to 4.
            If tim = 0 Then
                ext = 4
            Else
                tim -= 1
            End If
            time_str = Str(tim)
        End If

        If ext > 0 Then
            ' A new level resets the clock to 200 and credits that 200 to the score. It then
            ' rebuilds the maze, ghosts and player, and fc restarts so the blink and clock phases
            ' begin fresh.
            If ext = 2 Then
                ext = 0
                levelclear = False
                level += 1
                tim = 200
                Player.score += tim
                level_str = Str(level)
                time_str = Str(tim)
                score_str = Str(Player.score)

                fc = 0
                mymaze.create()
                ghost_add()
                player_add()
            Else
                ' Maps ext 3 to reason 0 (caught) and ext 4 to reason 1 (out of time). The next
                ' Paint draws the OVER screen and stops the timer.
                gamestate = State.OVER
                Player.reason = ext - 3
            End If
        End If
    End Sub

    ' *************************************************************

    Sub draw_maze(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Walks the flat array row by row, so the index is y * 19 + x for the 285 cells. Code 0 is
        ' drawn as nothing.
        Dim i As Integer, x As Integer, y As Integer

        i = 0
        For y = 0 To 14
            For x = 0 To 18

                Select Case mymaze.txtmaze(i)
                    Case 0
                    Case 1
                        e.Graphics.DrawImage(spriteno(1), 16 + x * 32, y * 32)
                    Case 2
                        e.Graphics.DrawImage(spriteno(2), 16 + x * 32, y * 32)
                    Case 3
                        e.Graphics.DrawImage(spriteno(3), 16 + x * 32, y * 32)
                    Case 10, 11, 12, 13
                        ' Fruit tile codes double as indexes into spriteno.
                        e.Graphics.DrawImage(spriteno(mymaze.txtmaze(i)), 16 + x * 32, y * 32)
                End Select

                i += 1
            Next
        Next

    End Sub

    ' *************************************************************

    Sub draw_mini_maze(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Draws only the walls, at half size. A 19-tile row is 304 px, so starting at 168 centers
        ' it: (640 - 304) / 2 = 168.
        Dim i As Integer, x As Integer, y As Integer

        i = 0
        For y = 0 To 14
            For x = 0 To 18
                If mymaze.txtmaze(i) = 2 Then
                    e.Graphics.DrawImage(spriteno(6), 168 + x * 16, 64 + y * 16)
                End If
                i += 1
            Next
        Next
    End Sub

    ' *************************************************************

    Sub fruit_add()
        ' get random position to place the fruit
        Dim i As Integer = Int(Rnd() * (UBound(mymaze.txtmaze)))

        ' One random attempt only. If the chosen cell is not empty, no fruit appears this time,
        ' and the next chance comes 60 frames later. The fruit code is 10 plus a value from 0 to
        ' 3.
        If mymaze.txtmaze(i) = 0 Then ' add fruit only to empty space
            mymaze.txtmaze(i) = 10 + Int(Rnd() * 4)
        End If

    End Sub

    ' *************************************************************
    Sub ghost_add()

        Dim i As Integer

        ' Ghosts respawn at four fixed corner tiles: columns 1 and 17, rows 1 and 13.
        ghost(0).PosX = 1 : ghost(0).PosY = 1
        ghost(1).PosX = 17 : ghost(1).PosY = 1
        ghost(2).PosX = 1 : ghost(2).PosY = 13
        ghost(3).PosX = 17 : ghost(3).PosY = 13

        ' Every ghost restarts aligned to its tile, moving right and not stunned.
        For i = 0 To UBound(ghost)
            ghost(i).OffsetX = 0
            ghost(i).OffsetY = 0
            ghost(i).DirX = 1
            ghost(i).counter = 0
        Next

    End Sub

    ' *************************************************************

    Sub ghost_draw(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Uses the ghost's own sprite while its counter is 0 and the shared sprite in slot 4 while
        ' it is stunned.
        Dim g As Mover, i As Integer, p1 As Integer, p2 As Integer

        For i = 0 To UBound(ghost)
            g = ghost(i)

            If g.counter = 0 Then
                p1 = 16 + g.PosX * 32 + g.OffsetX
                p2 = g.PosY * 32 + g.OffsetY
                e.Graphics.DrawImage(ghost_sprite(i), p1, p2)
            Else
                p1 = 16 + g.PosX * 32 + g.OffsetX
                p2 = g.PosY * 32 + g.OffsetY
                e.Graphics.DrawImage(ghost_sprite(4), p1, p2)
            End If
        Next
    End Sub

    ' *************************************************************
    Sub jumble()
        ' 21 random pair swaps of the four direction codes; a swap of an entry with itself leaves
        ' the order unchanged.
        Dim y As Integer, x As Integer, i As Integer

        For i = 0 To 20
            y = Int(Rnd() * 4)
            x = Int(Rnd() * 4)
            ' swap
            Dim z As Integer = order(y)
            order(y) = order(x)
            order(x) = z
        Next

    End Sub

    ' *************************************************************
    Sub ghost_update()

        Dim g As Mover, i As Integer, d As Boolean

        Dim o As Integer, n

        For i = 0 To UBound(ghost)
            g = ghost(i)
            ' Like the player, a ghost decides only on a tile. d marks a junction or a wall
            ' straight ahead.
            If g.OffsetX = 0 And g.OffsetY = 0 Then

                ' are we passing a junction?
                d = False

                If g.DirX <> 0 Then
                    If mymaze.maze_get(g.PosX, g.PosY - 1) <> 2 Or mymaze.maze_get(g.PosX, g.PosY + 1) <> 2 Then
                        d = True
                    End If
                End If

                If g.DirY <> 0 Then
                    If mymaze.maze_get(g.PosX - 1, g.PosY) <> 2 Or mymaze.maze_get(g.PosX + 1, g.PosY) <> 2 Then
                        d = True
                    End If
                End If

                If mymaze.maze_get(g.PosX + g.DirX, g.PosY + g.DirY) = 2 Then
                    d = True
                End If

                ' The ghost stops, then takes the first open direction in the shuffled order, so
                ' its route at a junction is random. Only one of DirX and DirY is set, because the
                ' loop exits on the first success.
                If d Then
                    ' yes. stop then try a new direction
                    g.DirX = 0
                    g.DirY = 0

                    ' shuffle the order in which directions are tried
                    jumble()

                    For o = 0 To UBound(order)
                        n = order(o)
                        If n = 1 Then
                            If mymaze.maze_get(g.PosX, g.PosY - 1) <> 2 Then g.DirY = -1
                        ElseIf n = 2 Then
                            If mymaze.maze_get(g.PosX + 1, g.PosY) <> 2 Then g.DirX = 1
                        ElseIf n = 3 Then
                            If mymaze.maze_get(g.PosX, g.PosY + 1) <> 2 Then g.DirY = 1
                        ElseIf n = 4 Then
                            If mymaze.maze_get(g.PosX - 1, g.PosY) <> 2 Then g.DirX = -1
                        End If

                        If g.DirX <> 0 Or g.DirY <> 0 Then
                            Exit For
                        End If
                    Next

                End If
            End If

            ' Stunned ghosts freeze in place. Active ghosts move 1 px per frame, half the player's
            ' speed, taking 32 frames per tile.
            If g.counter = 0 Then
                g.OffsetX += g.DirX
                g.OffsetY += g.DirY
            End If

            If g.OffsetX = 32 Or g.OffsetX = -32 Then
                g.PosX = g.PosX + g.DirX
                g.OffsetX = 0
            End If
            If g.OffsetY = 32 Or g.OffsetY = -32 Then
                g.PosY = g.PosY + g.DirY
                g.OffsetY = 0
            End If
        Next

    End Sub

    ' *************************************************************
    Sub player_add()

        ' The start tile is drawn from columns 2 to 16 and rows 2 to 12, and drawing repeats until
        ' it is not a wall.
        Dim n As Integer, x As Integer, y As Integer

        Do
            x = 2 + Int(Rnd() * 15)
            y = 2 + Int(Rnd() * 11)

            If mymaze.maze_get(x, y) <> 2 Then
                Player.PosX = x
                Player.PosY = y
                Exit Do
            End If
        Loop

        Player.clear()

        ' add some power tablets
        For n = 0 To 3
            Do
                x = Int(Rnd() * 19)
                y = Int(Rnd() * 15)

                If mymaze.maze_get(x, y) = 1 Then
                    mymaze.maze_set(x, y, 3)
                    Exit Do
                End If
            Loop
        Next

    End Sub

    ' *************************************************************
    Function collide() As Integer
        ' Ghosts are ignored while stunned. A hit checks the corners of a 24 px square inset 4 px
        ' inside the player's tile against the ghost's full 32 px square. The 16 px draw shift is
        ' left out of both, so it cancels.
        Dim px As Integer, py As Integer, i As Integer
        Dim gx, gy As Integer, d As Integer

        px = (Player.PosX * 32) + Player.OffsetX + 4
        For i = 0 To UBound(ghost)

            If ghost(i).counter = 0 Then

                If Player.counter = 0 Then
                    ' player does not have a power tablet, so if he meets a ghost he will die
                    py = Player.PosY * 32 + Player.OffsetY + 4
                    ' The first pass tests the top corners; adding 23 to py makes the second pass
                    ' test the bottom corners.
                    For d = 0 To 1
                        With ghost(i)
                            gx = .PosX * 32 + .OffsetX
                            gy = .PosY * 32 + .OffsetY

                            If px >= gx And px <= gx + 31 Then

                                If py >= gy And py <= gy + 31 Then
                                    ' Any corner inside a live ghost's square ends the check with
                                    ' a catch. Example: player tile (5,3) gives px 164, py 100.
                                    ' Ghost (6,3) with offset -10 gives gx 182, gy 96. Then px +
                                    ' 23 = 187 is in 182..213 and 100 is in 96..127, so a catch.
                                    Return 1
                                End If
                            End If

                            If px + 23 >= gx And px + 23 <= gx + 31 Then
                                If py >= gy And py <= gy + 31 Then
                                    Return 1
                                End If
                            End If

                        End With
                        py += 23
                    Next

                Else
                    ' player has a power tablet so if he meets a ghost, it will die
                    py = Player.PosY * 32 + Player.OffsetY + 4
                    For d = 0 To 1
                        With ghost(i)
                            gx = .PosX * 32 + .OffsetX
                            gy = .PosY * 32 + .OffsetY

                            If px >= gx And px <= gx + 31 Then
                                If py >= gy And py <= gy + 31 Then
                                    ' A powered player stuns the ghost for 15 slow ticks and
                                    ' scores 10. The function keeps checking and returns 0,
                                    ' because a powered player is never caught.
                                    .counter = 15
                                    Player.score += 10
                                End If
                            End If

                            If px + 23 >= gx And px + 23 <= gx + 31 Then
                                If py >= gy And py <= gy + 31 Then
                                    .counter = 15
                                    Player.score += 10
                                End If
                            End If
                        End With
                        py += 23
                    Next
                End If
            End If

        Next

        Return 0

    End Function

    ' *************************************************************
    Private Sub Form1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        ' Movement keys are ignored outside play. Starting from WELCOME clears all four flags.
        If gamestate <> State.GAME Then Return

        Select Case e.KeyCode
            Case Keys.Right
                myright = False
            Case Keys.Left
                myleft = False
            Case Keys.Up
                up = False
            Case Keys.Down
                down = False
        End Select

    End Sub

    ' *************************************************************
    Private Sub Form1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Arrow keys only set flags; draw_game applies them when the player next reaches a tile.
        If gamestate <> State.GAME Then Return

        Select Case e.KeyCode
            Case Keys.Right
                myright = True
            Case Keys.Left
                myleft = True
            Case Keys.Up
                up = True
            Case Keys.Down
                down = True
        End Select

    End Sub

    Private Sub setstate(ByVal gs As State)
        gamestate = gs
    End Sub

    ' *************************************************************
    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        ' Character keys drive the screen changes. The timer is off in every state but GAME, so
        ' changes made outside play call Invalidate to get repainted.
        Select Case gamestate

            Case State.WELCOME
                If e.KeyChar = " "c Then
                    ' Space on the welcome screen starts a new game: level 1, 200 time, 3 lives
                    ' and score 0. It clears leftover outcomes and keys, and builds a fresh maze
                    ' and spawn points before showing READY.
                    level = 1
                    tim = 200
                    level_str = Str(level)
                    time_str = Str(tim)

                    Player.lives = 3
                    Player.score = 0
                    ext = 0
                    levelclear = False
                    up = False
                    down = False
                    myleft = False
                    myright = False
                    mymaze.create()
                    player_add()
                    ghost_add()
                    setstate(State.READY)
                    Invalidate()
                End If

                If e.KeyChar = ChrW(27) Then
                    Me.Close()
                End If


            Case State.READY
                ' Escape returns to WELCOME but also falls into the Else below. Any key other than
                ' space rebuilds the maze and moves the player, so the previewed layout can be
                ' rerolled.
                If e.KeyChar = ChrW(27) Then
                    Me.setstate(State.WELCOME)
                End If

                If e.KeyChar = " "c Then
                    ' game starts
                    Timer1.Enabled = True
                    setstate(State.GAME)

                Else
                    mymaze.create()
                    player_add()
                    Invalidate()
                End If


            Case State.GAME
                If e.KeyChar = ChrW(27) Then
                    ' player surrenders
                    Player.reason = 99
                    setstate(State.OVER)
                End If

                If e.KeyChar = "q" Then
                    ' debug: player surrenders
                    setstate(State.OVER)
                End If

                If e.KeyChar = "c" Then
                    ' debug: clear the maze - move to next stage
                    mymaze.cheat()
                End If

                If e.KeyChar = "t" Then
                    ' debug: set time to 5
                    tim = 5
                End If

            Case State.OVER
                ' Escape and space both return to WELCOME. Invalidate is needed because the timer
                ' is off.
                If e.KeyChar = ChrW(27) Then
                    setstate(State.WELCOME)
                    Invalidate()
                End If

                If e.KeyChar = " "c Then
                    setstate(State.WELCOME)
                    Invalidate()
                End If



        End Select

    End Sub


    ' *************************************************************
    <STAThread()> _
    Shared Sub Main(ByVal args() As String)
        ' Visual styles must be enabled before the form is created; the STAThread attribute runs
        ' the message loop on a single-threaded apartment thread, as Windows Forms requires.
        Application.EnableVisualStyles()
        Application.Run(New Form1)
    End Sub


End Class
