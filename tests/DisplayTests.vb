Public Class DisplayTests
    Private Shared ReadOnly Fps As New Rectangle(150, 448, 80, 16), Bar As New Rectangle(30, 450, 101, 11), Continues As New Rectangle(250, 448, 110, 16)

    Private Shared Function Hud(setting As String) As Boolean()
        Using game As New Game(setting)
            game.WriteMap(1, 300)
            game.Press("Return")
            Assert.True(Game.WaitFor(Function() game.Replay().Length > 60))
            Dim shot As Bitmap = game.Shot()
            Return {Fps, Bar, Continues}.Select(Function(area) Game.Shows(shot, area, Function(c) c.ToArgb() = Color.White.ToArgb())).ToArray()
        End Using
    End Function

    ' Job 13: setting lines 2, 3 and 5 show the FPS, the map progress bar and the continues left.
    <Fact>
    Public Sub SettingsShowOrHideTheHud()
        Assert.Equal({True, True, True}, Hud(Game.Settings))
        Assert.Equal({False, False, False}, Hud("1,False,False,3,False,True,False,RePlay1.dat,TESTPLAYER"))
    End Sub

    ' Job 13: setting line 1 chooses the window or full screen, and F12 switches between them.
    <Fact>
    Public Sub WindowModeAndF12()
        Using game As New Game("0,True,True,3,True,True,False,RePlay1.dat,TESTPLAYER")
            Assert.Equal(1024, game.Shot().Width)
            game.NewGame()
            game.Press("F12")
            Assert.True(Game.WaitFor(Function() game.Shot().Width = 640))
            Threading.Thread.Sleep(1000)
            game.Press("F12")
            Assert.True(Game.WaitFor(Function() game.Shot().Width = 1024))
        End Using
    End Sub
End Class
