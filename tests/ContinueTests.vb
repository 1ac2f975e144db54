Public Class ContinueTests
    Private Const ContinueScreen As Integer = &H2040, GameOverScreen As Integer = &H400000
    Private Shared ReadOnly Left As New Rectangle(260, 180, 70, 18)

    ' Job 7: HP at 3 or less opens the continue menu with the count left; YES spends one and plays
    ' on, NO shows game over, Enter there returns to the title; with no continues left game over
    ' comes at once.
    <Fact>
    Public Sub LowHpOffersTheContinuesLeftThenGameOver()
        Using game As New Game("1,True,True,2,True,True,False,RePlay1.dat,TESTPLAYER")
            game.NewGame()
            game.Command("DEBUG?HP=3")
            Threading.Thread.Sleep(1500)
            Dim menu As Bitmap = game.Shot()
            Assert.Equal(ContinueScreen, Game.Pixel(menu, 10, 10))
            game.Press("Return")
            Dim frames As Integer = game.Replay().Length
            Assert.True(Game.WaitFor(Function() game.Replay().Length > frames + 30))
            Threading.Thread.Sleep(2000)
            game.Command("DEBUG?HP=3")
            Threading.Thread.Sleep(1500)
            Dim second As Bitmap = game.Shot()
            Assert.Equal(ContinueScreen, Game.Pixel(second, 10, 10))
            Assert.NotEqual(Game.Pixels(menu, Left), Game.Pixels(second, Left))
            game.Press("s")
            game.Press("Return")
            Threading.Thread.Sleep(800)
            Assert.Equal(GameOverScreen, game.Screen())
            ' A short Enter on game over brings back the title, and Enter there starts the next game.
            game.Press("Return", 100)
            Assert.True(Game.WaitFor(AddressOf game.OnTitle), "no title after game over")
            Assert.Empty(game.Replay("RePlay2.dat"))
            game.Press("Return")
            Assert.True(Game.WaitFor(Function() game.Replay("RePlay2.dat").Length > 30))
            game.Command("DEBUG?CONT=0")
            game.Command("DEBUG?HP=3")
            Assert.True(Game.WaitFor(Function() game.Screen() = GameOverScreen))
            game.Press("Return", 100)
            Assert.True(Game.WaitFor(AddressOf game.OnTitle), "no title after game over with no continues left")
            Assert.Empty(game.Replay("RePlay3.dat"))
        End Using
    End Sub
End Class
