Public Class ConsoleTests
    ' Job 14: F3's DEBUG? commands set HP, MX and the stage number (MAPNUM= also goes into the
    ' replay); other text gets the teasing message box and changes nothing.
    <Fact>
    Public Sub DebugCommandsSetTheRunAndOtherTextTeases()
        Using game As New Game()
            game.WriteMap(1, 300)
            game.NewGame()
            game.Command("DEBUG?HP=42")
            game.Command("DEBUG?MX=200")
            game.Command("DEBUG?MAPNUM=3")
            game.Command("HP=7")
            game.Answer()
            Assert.Contains("MAPNUM=3", game.Replay())

            game.Quit(True)
            Dim saved = game.Saved()
            Assert.Equal({"42", "3"}, {saved("HP"), saved("MapNum")})
            Assert.InRange(CInt(saved("MX")), 200, 210)
        End Using
    End Sub

    ' Job 15: after DEBUG?COM the player steps out of an enemy's way by itself, and from the next
    ' start through the title (here after DEBUG?GAMECLEAR and game over) it also fires by itself.
    <Fact>
    Public Sub ComDodgesAndThenFiresByItself()
        Using game As New Game()
            game.WriteMap(1, 300, (11, 20, 1), (12, 20, 1), (11, 30, 1), (12, 30, 1))
            game.NewGame()
            game.Command("DEBUG?COM")
            Assert.Equal({52.0, 210.0}, game.LastFrame().Take(2))
            Assert.True(Game.WaitFor(Function() Not game.LastFrame().Take(2).SequenceEqual({52.0, 210.0})), "the player never moved")
            Assert.All(game.Replay(), Sub(line) Assert.EndsWith(",0", line))

            game.Command("DEBUG?GAMECLEAR")
            game.Answer()
            Threading.Thread.Sleep(500)
            game.Press("Return", 100)
            Threading.Thread.Sleep(1000)
            game.Press("Return", 100)
            Assert.True(Game.WaitFor(Function() File.Exists(game.DataFile("RePlay2.dat")) AndAlso game.Replay("RePlay2.dat").Length > 30))
            Assert.All(game.Replay("RePlay2.dat").Reverse().Take(20), Sub(line) Assert.EndsWith(",-1", line))
        End Using
    End Sub
End Class
