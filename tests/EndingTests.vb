Public Class EndingTests
    Private Const EndingScreen As Integer = &H400040, LastScreen As Integer = &H3040, HappiScreen As Integer = &H404000, TitleScreen As Integer = &H80

    ' Saves a run and resumes it from the title, so that the title shows the save-data rows.
    Friend Shared Sub ResumeSaved(game As Game)
        game.NewGame()
        game.Quit(True)
        game.Start()
        game.Press("s", 100)
        Threading.Thread.Sleep(300)
        game.Press("Return")
        Assert.True(Game.WaitFor(Function() File.Exists(game.DataFile("RePlay2.dat")) AndAlso game.Replay("RePlay2.dat").Length > 2))
    End Sub

    ' Ends the last stage from the debug console and goes through the ending's screens with Enter.
    Friend Shared Sub ClearLastStage(game As Game, lastStage As Integer)
        game.Command("DEBUG?MAPNUM=" & lastStage)
        game.Command("DEBUG?MAPRELOAD")
        Assert.True(Game.WaitFor(Function() game.Screen() = EndingScreen), "no ending picture")
        Threading.Thread.Sleep(1200)
        game.Press("Return")
        Assert.True(Game.WaitFor(Function() game.Screen() = LastScreen), "no last picture")
        game.Press("Return")
        Threading.Thread.Sleep(1200)
        game.Press("Return")
    End Sub

    ' Job 8: after stage 8 come the ending, the last picture (Enter skips its scroll), a clear
    ' record in CS.dat, the Happi screen on the first clear, HappiOK saved, and the title with a
    ' fourth row.
    <Fact>
    Public Sub EndingRecordsTheClearAndOpensHappiMode()
        Using game As New Game()
            ResumeSaved(game)
            ClearLastStage(game, 8)
            Assert.True(Game.WaitFor(Function() game.Screen() = HappiScreen), "no Happi screen")
            Dim record As String() = File.ReadAllLines(game.DataFile("CS.dat")).Single().Split(","c)
            Assert.Equal({"TESTPLAYER", "3", "3"}, {record(0), record(2), record(3)})
            Assert.Equal(5, record.Length)

            game.Press("Return")
            Assert.True(Game.WaitFor(Function() game.Screen() = TitleScreen), "no title")
            Assert.Equal("True", game.Saved()("HappiOK"))
            Assert.True(Game.Shows(game.Shot(), New Rectangle(255, 437, 100, 16), Function(c) c.ToArgb() = Color.White.ToArgb()))
        End Using
    End Sub

    ' Job 10: ハピネスモード fires homing shots that turn toward an enemy, skips stage 9 for the
    ' DANMANIUM stage 10, and ends with the ending.
    <Fact>
    Public Sub HappiModeHomesSkipsStage9AndEnds()
        Using game As New Game()
            ResumeSaved(game)
            ClearLastStage(game, 8)
            Threading.Thread.Sleep(1000)
            game.Press("Return")
            Assert.True(Game.WaitFor(Function() game.Screen() = TitleScreen), "no title")
            game.WriteMap(1, 300, (2, 2, 21))
            For Each key As String In {"w", "w", "w", "s", "s", "s"}
                game.Press(key, 100)
                Threading.Thread.Sleep(300)
            Next
            game.Press("Return")
            Assert.True(Game.WaitFor(Function() File.Exists(game.DataFile("RePlay3.dat")) AndAlso game.Replay("RePlay3.dat").Length > 40))
            game.KeyDown("z")
            Assert.True(Game.WaitFor(Function() Game.Shows(game.Shot(), New Rectangle(100, 0, 540, 150), Function(c) c.R = 80 AndAlso c.G > 80 AndAlso c.B = 80)), "no shot turned up toward the enemy")
            game.KeyUp("z")

            game.Command("DEBUG?MAPNUM=8")
            game.Command("DEBUG?MAPRELOAD")
            Assert.True(Game.WaitFor(Function() Game.Shows(game.Shot(), New Rectangle(75, 50, 65, 18), Function(c) c.ToArgb() = Color.White.ToArgb())), "no DANMANIUM stage label")
            ClearLastStage(game, 10)
        End Using
    End Sub
End Class
