''' <summary>
''' The maze: 19 columns by 15 rows stored row by row, so column x of row y is txtmaze(y * 19 + x).
''' Cell codes: 0 empty, 1 dot, 2 wall, 3 power pill, 10 to 13 fruit.
''' </summary>
Public Class Maze
    Public txtmaze(284) As Integer

    ''' <summary>
    ''' Builds a new random maze. Every cell starts as wall; corridors one tile wide are then carved
    ''' from (1,1) through the cells of odd column and row, so the ghost corners are open, the outer
    ''' ring stays wall and every open cell, dotted, can be reached from every other.
    ''' </summary>
    Sub create()
        Dim i As Integer
        For i = 0 To UBound(txtmaze)
            txtmaze(i) = 2
        Next
        carve(1, 1)
    End Sub

    Private Sub carve(ByVal x As Integer, ByVal y As Integer)
        Dim dx() As Integer = {0, 2, 0, -2}, dy() As Integer = {-2, 0, 2, 0}
        Dim i As Integer, j As Integer, t As Integer, nx As Integer, ny As Integer

        maze_set(x, y, 1)
        ' try the four directions in random order
        For i = 3 To 1 Step -1
            j = Int(Rnd() * (i + 1))
            t = dx(i) : dx(i) = dx(j) : dx(j) = t
            t = dy(i) : dy(i) = dy(j) : dy(j) = t
        Next
        For i = 0 To 3
            nx = x + dx(i)
            ny = y + dy(i)
            If nx > 0 And nx < 18 And ny > 0 And ny < 14 AndAlso maze_get(nx, ny) = 2 Then
                maze_set(x + dx(i) \ 2, y + dy(i) \ 2, 1)
                carve(nx, ny)
            End If
        Next
    End Sub

    Function maze_get(ByVal x As Integer, ByVal y As Integer) As Integer
        Return txtmaze(y * 19 + x)
    End Function

    Sub maze_set(ByVal x As Integer, ByVal y As Integer, ByVal v As Integer)
        txtmaze(y * 19 + x) = v
    End Sub

    Function maze_count(ByVal v As Integer) As Integer
        Dim i As Integer, n As Integer
        For i = 0 To UBound(txtmaze)
            If txtmaze(i) = v Then n += 1
        Next
        Return n
    End Function

    ''' <summary>
    ''' Debug: empties every dot but the last one, so eating that dot clears the level.
    ''' </summary>
    Sub cheat()
        Dim i As Integer, n As Integer = maze_count(1)
        For i = 0 To UBound(txtmaze)
            If txtmaze(i) = 1 And n > 1 Then
                txtmaze(i) = 0
                n -= 1
            End If
        Next
    End Sub
End Class
