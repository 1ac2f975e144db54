Public Class StartTests
    ' Job 2: Enter on the title starts stage 1, and the replay file gets one line a frame.
    <Fact>
    Public Sub NewGameRecordsAReplayLineEachFrame()
        Using game As New Game()
            Assert.Empty(game.Replay())
            game.NewGame()
            Dim first As Integer = game.Replay().Length
            Threading.Thread.Sleep(2000)
            Assert.InRange(game.Replay().Length - first, 60, 130)
            Assert.Equal("100,0,0,0,0,0", game.Replay()(0))
        End Using
    End Sub
End Class
