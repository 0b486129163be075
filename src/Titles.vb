''' <summary>
''' The still screens' text, drawn in Form1's Verdana and yellow on the black 640x480 client area:
''' the title screen, the maze preview and the game-over screen.
''' </summary>
Public Class Titles
    Private myfont As New Font("Verdana", 12)
    Private bigfont As New Font("Verdana", 24, FontStyle.Bold)
    Private mybrush As New SolidBrush(Color.Yellow)
    Private centre As New StringFormat With {.Alignment = StringAlignment.Center}

    ' Draws each line centred across the window, 24 px apart, starting at top.
    Private Sub lines(ByVal e As PaintEventArgs, ByVal top As Integer, ByVal ParamArray text() As String)
        Dim i As Integer
        For i = 0 To UBound(text)
            e.Graphics.DrawString(text(i), myfont, mybrush, New RectangleF(0, top + i * 24, 640, 24), centre)
        Next
    End Sub

    Sub welcome(ByVal e As PaintEventArgs)
        e.Graphics.DrawString("Welcome", bigfont, mybrush, New RectangleF(0, 120, 640, 48), centre)
        lines(e, 200, "Eat every dot before the time runs out, and keep away from the ghosts.", _
              "A power pill lets you eat them for a while.", "", _
              "Arrow keys move", "SPACE starts", "ESC quits")
    End Sub

    ' The preview maze fills x 168 to 472 and y 64 to 304, so the text stays above and below it.
    Sub ready(ByVal e As PaintEventArgs)
        lines(e, 24, "Press SPACE to play this maze")
        lines(e, 336, "Any other key builds a new maze", "ESC goes back to the title screen")
    End Sub

    ''' <summary>
    ''' Drawn over the frozen board, on a black panel: why the game ended, the final score and how
    ''' to go back.
    ''' </summary>
    Sub DrawGameOverScreen(ByVal reason As Integer, ByVal e As PaintEventArgs)
        Dim why As String
        Select Case reason
            Case 0
                why = "A ghost caught you"
            Case 1
                why = "You ran out of time"
            Case 99
                why = "You gave up"
            Case Else
                why = "The game is over"
        End Select

        e.Graphics.FillRectangle(Brushes.Black, 120, 150, 400, 180)
        e.Graphics.DrawRectangle(Pens.Yellow, 120, 150, 400, 180)
        e.Graphics.DrawString("GAME OVER", bigfont, mybrush, New RectangleF(0, 165, 640, 48), centre)
        lines(e, 225, why, "Final score:" & Str(Player.score), "SPACE or ESC returns to the title screen")
    End Sub
End Class
