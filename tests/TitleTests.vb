Public Class TitleTests
    ' Job 1: F7 inverts the title picture and turns the menu text black; Escape ends the program.
    <Fact>
    Public Sub F7InvertsTheTitleAndEscapeEnds()
        Using game As New Game()
            Assert.True(game.OnTitle())

            game.Press("F7")
            Dim shot As Bitmap = game.Shot()
            Assert.Equal(&HFFFF7F, Game.Pixel(shot, 10, 10))
            Assert.True(Game.Shows(shot, Game.TitleCursor, Function(c) c.ToArgb() = Color.Black.ToArgb()))

            game.Press("F7")
            Assert.Equal(&H80, game.Screen())
            game.Press("Escape")
            Assert.True(game.Exited())
        End Using
    End Sub
End Class
