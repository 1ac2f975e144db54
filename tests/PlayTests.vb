Public Class PlayTests
    ' How far the player moved (Px, Py) while the keys were held.
    Private Shared Function Moved(game As Game, keys As String) As (X As Double, Y As Double)
        Dim before As Double() = game.LastFrame()
        game.Press(keys, 300)
        Dim after As Double() = game.LastFrame()
        Return (after(0) - before(0), after(1) - before(1))
    End Function

    Private Shared Function Pattern(game As Game, key As String) As Double
        game.Press(key)
        Threading.Thread.Sleep(400)
        Return game.LastFrame()(2)
    End Function

    ' Job 3: WASD and the arrows move 5 px a frame, 3 with N or X held; Z or Space fire; K/F and
    ' I/R change the pattern within 0-2; pattern 1 overheats; F8 toggles auto-fire; a kill adds
    ' the enemy's EScore.
    <Fact>
    Public Sub KeysMoveFireAndChangeThePattern()
        Using game As New Game()
            game.WriteMap(1, 300, (12, 3, 1))
            game.NewGame()
            game.Press("z", 3000)
            Assert.Contains(game.Replay().Reverse().Take(20), Function(line) line.EndsWith(",-1"))
            Assert.Equal(0.0, game.LastFrame()(3))
            game.Press("space")
            Assert.Contains(game.Replay().Reverse().Take(20), Function(line) line.EndsWith(",-1"))

            Dim up = Moved(game, "Up"), down = Moved(game, "n s"), right = Moved(game, "d"), left = Moved(game, "x Left")
            Assert.True(up.X = 0 AndAlso up.Y < 0 AndAlso up.Y Mod 5 = 0, $"Up moved {up}")
            Assert.True(down.X = 0 AndAlso down.Y > 0 AndAlso down.Y Mod 3 = 0, $"N+S moved {down}")
            Assert.True(right.Y = 0 AndAlso right.X > 0 AndAlso right.X Mod 5 = 0, $"D moved {right}")
            Assert.True(left.Y = 0 AndAlso left.X < 0 AndAlso left.X Mod 3 = 0, $"X+Left moved {left}")
            Assert.True(Moved(game, "w").Y < 0 AndAlso Moved(game, "a").X < 0)

            Assert.Equal({1.0, 2.0, 2.0, 1.0, 0.0, 0.0}, {Pattern(game, "k"), Pattern(game, "f"), Pattern(game, "k"), Pattern(game, "i"), Pattern(game, "r"), Pattern(game, "i")})

            game.Press("F8", 60)
            Threading.Thread.Sleep(300)
            Assert.Equal(-1.0, game.LastFrame()(3))
            Pattern(game, "k")
            Assert.True(Game.WaitFor(Function() Game.Shows(game.Shot(), New Rectangle(370, 448, 130, 16), Function(c) c.R = 0 AndAlso c.G > 0 AndAlso c.B = 0)), "no overheat shown")
            game.Press("F8", 60)
            Threading.Thread.Sleep(300)
            Assert.Equal(0.0, game.LastFrame()(3))

            game.Quit(True)
            Assert.Equal("100", game.Saved()("Score"))
        End Using
    End Sub

    ' Shots pass through a 30, which only the stage's commands move and remove: it stays at x 599
    ' under a stream of piercing pattern 2 shots.
    <Fact>
    Public Sub ShotsDoNotHurtA30()
        Using game As New Game()
            game.WriteMap(1, 300, (12, 2, 30))
            game.NewGame()
            game.Command("DEBUG?HP=100000")
            Pattern(game, "k")
            Pattern(game, "k")
            game.Press("z", 5000)
            Assert.True(Game.Shows(game.Shot(), New Rectangle(610, 220, 30, 18), Function(c) c.ToArgb() = Color.White.ToArgb()), "the 30 was shot down")
        End Using
    End Sub
End Class
