''' <summary>
''' Checks that Form1's Load sizes the window, fills both sprite arrays and builds a dotted maze,
''' and that the Intro splash opens and closes its modal dialog.
''' </summary>
Public Class StartTests
    <Fact>
    Sub LoadTakesEverySpriteFromTheResourcesAndBuildsTheMaze()
        Dim f = Start()
        Assert.Equal(New Size(640, 480), f.ClientSize)
        Dim sprites() As Bitmap = Field(f, "spriteno")
        ' Sprites are expected at 32 px wide, except index 6 at 16 px.
        For Each i In {1, 2, 3, 5, 7, 10, 11, 12, 13}
            Assert.Equal(32, sprites(i).Width)
        Next
        Assert.Equal(16, sprites(6).Width)
        Dim ghosts() As Bitmap = Field(f, "ghost_sprite")
        For i = 0 To 4
            Assert.Equal(32, ghosts(i).Width)
        Next
        Assert.True(MazeOf(f).maze_count(1) > 0)
    End Sub

    <Fact>
    Sub IntroOpensTheWelcomeDialogWithItsPictureButton()
        Dim picture As Button = Nothing, width As Integer
        ' Show must return only after this Tick has closed the modal dialog, because the timer
        ' ticks inside that dialog's message loop, so the asserts after Show see the values it
        ' recorded.
        Dim closer As New Timer With {.Interval = 300}
        AddHandler closer.Tick,
            Sub()
                closer.Stop()
                For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                    picture = dialog.Controls("playasia")
                    width = picture.BackgroundImage.Width
                    dialog.Close()
                Next
            End Sub
        closer.Start()
        Dim splash As New Intro
        splash.Show()
        Assert.Equal(200, width)
        ' The picture button must be disposed once its dialog has closed.
        Assert.True(picture.IsDisposed)
    End Sub
End Class
