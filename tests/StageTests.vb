Public Class StageTests
    ' The stage label "StageN" is drawn at (0, 50) for the first frames of a stage.
    Private Shared ReadOnly Label As New Rectangle(0, 50, 71, 21)

    ' Job 4: stage 1 plays Data\Map1.dat with no fallback message box, and when it ends
    ' (DEBUG?MAPRELOAD) stage 2 follows with its own map and label.
    <Fact>
    Public Sub StageLoadsItsMapAndTheNextStageFollows()
        Using game As New Game()
            game.NewGame()
            Assert.False(game.DialogOpen())
            Dim stage1 As Integer() = Game.Pixels(game.Shot(), Label)
            Assert.Contains(Color.White.ToArgb(), stage1)

            game.Command("DEBUG?MAPRELOAD")
            Assert.True(Game.WaitFor(Function() game.Replay().SkipWhile(Function(l) l <> "MAPRELOAD").Count() > 2))
            Assert.False(game.DialogOpen())
            Dim stage2 As Integer() = Game.Pixels(game.Shot(), Label)
            Assert.Contains(Color.White.ToArgb(), stage2)
            Assert.NotEqual(stage1, stage2)
        End Using
    End Sub

    ' A command cell (38 here, which moves the 30s) leaves no enemy in the slot it takes: the
    ' slot of the killed 1 does not bring that enemy back, so its score is counted once.
    <Fact>
    Public Sub CommandCellsLeaveNoEnemyBehind()
        Using game As New Game()
            game.WriteMap(1, 300, (12, 3, 1), (12, 20, 38))
            game.NewGame()
            game.Press("z", 9000)
            game.Quit(True)
            Assert.Equal("100", game.Saved()("Score"))
        End Using
    End Sub

    ' Job 16: a broken map file brings the message box, then a random map that still plays.
    <Fact>
    Public Sub BrokenMapFallsBackToARandomMap()
        Using game As New Game()
            File.WriteAllText(game.DataFile("Map1.dat"), "broken")
            game.Press("Return")
            Assert.True(Game.WaitFor(AddressOf game.DialogOpen))
            Threading.Thread.Sleep(500)
            game.Press("Return")
            Assert.True(Game.WaitFor(Function() game.Replay().Length > 20))
            Assert.False(game.DialogOpen())
        End Using
    End Sub
End Class
