Public Class ReplayTests
    ' Job 11: with setting line 6 True each new game records under the first RePlayN.dat name not
    ' yet used: the header HP,Score,MX,MAPNUMS,Py,Px, then one line a frame. With it False there is
    ' no new file.
    <Fact>
    Public Sub RecordingTakesTheNextFreeName()
        Using game As New Game()
            File.WriteAllText(game.DataFile("RePlay2.dat"), "kept")
            game.Press("Escape")
            Assert.True(game.Exited())
            game.Start()
            Assert.Empty(game.Replay("RePlay3.dat"))
            Assert.Equal("kept", File.ReadAllText(game.DataFile("RePlay2.dat")))
            game.Press("Return")
            Assert.True(Game.WaitFor(Function() game.Replay("RePlay3.dat").Length > 30))
            Assert.Equal("100,0,0,0,0,0", game.Replay("RePlay3.dat")(0))
            Assert.All(game.Replay("RePlay3.dat").Skip(1), Sub(line) Assert.Matches("^-?\d+,-?\d+,[0-2],(0|-1)$", line))
            game.Quit(False)

            File.WriteAllLines(game.DataFile("setting.dat"), "1,True,True,3,True,False,False,RePlay1.dat,TESTPLAYER".Split(","c))
            game.Start()
            game.Press("Return")
            Threading.Thread.Sleep(2000)
            Assert.False(File.Exists(game.DataFile("RePlay4.dat")))
        End Using
    End Sub

    ' Whether the replay's closing message is on the screen (the HUD is gone).
    Private Shared Function Ended(shot As Bitmap) As Boolean
        Return Game.Shows(shot, New Rectangle(0, 0, 190, 36), Function(c) c.ToArgb() = Color.White.ToArgb()) AndAlso
            Not Game.Shows(shot, New Rectangle(150, 448, 80, 16), Function(c) c.ToArgb() = Color.White.ToArgb())
    End Function

    ' Job 12: with line 7 True the game plays the file named on line 8 again: the player follows
    ' the recorded path, S shows every fifth frame, and at the end the message waits for Enter.
    <Fact>
    Public Sub PlaybackFollowsTheRecordedRun()
        Using game As New Game()
            game.WriteMap(1, 300)
            game.NewGame()
            game.Press("d", 1000)
            game.Press("Up", 600)
            Threading.Thread.Sleep(6000)
            Dim rest As Double() = game.LastFrame()
            Dim frames As Integer = game.Replay().Length
            game.Quit(False)
            Assert.NotEqual({52.0, 210.0}, rest.Take(2))

            File.WriteAllLines(game.DataFile("setting.dat"), "1,True,True,3,True,False,True,RePlay1.dat,TESTPLAYER".Split(","c))
            game.Start()
            game.Press("Return")
            Dim player As New Rectangle(CInt(rest(0)), CInt(rest(1)), 40, 16)
            Assert.True(Game.WaitFor(Function() Game.Shows(game.Shot(), player, Function(c) c.R = 255 AndAlso c.G = 0 AndAlso c.B = 0)), "the player never reached the recorded spot")
            Dim clock As Stopwatch = Stopwatch.StartNew()
            game.KeyDown("s")
            Assert.True(Game.WaitFor(Function() Ended(game.Shot())), "no closing message")
            game.KeyUp("s")
            Assert.InRange(clock.Elapsed.TotalSeconds, 0, 5.5)
            ' A short Enter brings back the title, and Enter there starts the playback over from
            ' the recorded start.
            game.Press("Return", 100)
            Assert.True(Game.WaitFor(AddressOf game.OnTitle), "no title after the playback")
            game.Press("Return")
            Assert.True(Game.WaitFor(Function() Not Ended(game.Shot()) AndAlso Game.Shows(game.Shot(), New Rectangle(52, 210, 40, 16), Function(c) c.R = 255 AndAlso c.G = 0 AndAlso c.B = 0)), "the playback did not start over")
        End Using
    End Sub
End Class
