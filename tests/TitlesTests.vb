''' <summary>
''' Paints each still screen onto a bitmap and counts the titles' yellow pixels, to check that each
''' screen draws text and that the game-over text changes with Player.reason.
''' </summary>
Public Class TitlesTests
    <Fact>
    Sub EachStillScreenDrawsItsOwnText()
        Dim f = Start()
        Assert.True(Yellow(Paint(f), New Rectangle(0, 0, 640, 480)) > 0)

        Press(f, " "c)
        Dim preview = Paint(f)
        ' The preview text must land above y 64 and below y 304, the band that Titles.ready keeps
        ' clear of the maze.
        Assert.True(Yellow(preview, New Rectangle(0, 0, 640, 64)) > 0)
        Assert.True(Yellow(preview, New Rectangle(0, 304, 640, 176)) > 0)

        Press(f, " "c)
        Press(f, ChrW(27))
        Assert.True(Yellow(Paint(f), New Rectangle(0, 0, 640, 480)) > 0)
    End Sub

    <Fact>
    Sub TheGameOverTextDiffersWithTheReason()
        Dim f = Play()
        Press(f, ChrW(27))
        Dim screens As New List(Of Integer())
        ' Reason 7 reaches Case Else, so all four captions are compared, and every pair of screens
        ' must differ.
        For Each reason In {0, 1, 99, 7}
            Player.reason = reason
            screens.Add(Paint(f))
        Next
        For i = 0 To 3
            For j = i + 1 To 3
                Assert.NotEqual(screens(i), screens(j))
            Next
        Next
    End Sub
End Class
