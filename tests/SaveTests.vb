Public Class SaveTests
    ' Job 5: Escape opens the save menu, Escape there goes back to the game, NO ends unsaved.
    <Fact>
    Public Sub SaveMenuReturnsOrEndsWithoutSaving()
        Using game As New Game()
            game.NewGame()
            game.Press("Escape")
            Threading.Thread.Sleep(800)
            Assert.Equal(&H402000, game.Screen())
            Dim frames As Integer = game.Replay().Length
            game.Press("Escape")
            Assert.True(Game.WaitFor(Function() game.Replay().Length > frames + 30))

            game.Quit(False)
            Assert.Empty(game.Saved())
        End Using
    End Sub

    ' Jobs 5 and 6: YES saves the run and ends; the title then offers 途中から始める (W/S move
    ' the cursor), which brings back the saved HP, Score and position, with MX and MapNum one
    ' lower.
    <Fact>
    Public Sub SavedRunResumesFromTheTitle()
        Using game As New Game()
            game.NewGame()
            game.Press("Up", 300)
            game.Quit(True)
            Dim saved = game.Saved()
            Assert.Equal("True", saved("OKSAVEDATA"))
            Assert.NotEqual("210", saved("PY"))
            Assert.Equal("1", saved("MapNum"))

            game.Start()
            For Each key As String In {"s", "s", "w"}
                game.Press(key, 100)
                Threading.Thread.Sleep(300)
            Next
            game.Press("Return")
            Assert.True(Game.WaitFor(Function() File.Exists(game.DataFile("RePlay2.dat")) AndAlso game.Replay("RePlay2.dat").Length > 2))
            Dim expected As String = String.Join(",", saved("HP"), saved("Score"), CInt(saved("MX")) - 1, 0, saved("PY"), saved("PX"))
            Assert.Equal(expected, game.Replay("RePlay2.dat")(0))
            Assert.StartsWith(saved("PX") & "," & saved("PY") & ",", game.Replay("RePlay2.dat")(1))
        End Using
    End Sub
End Class
