Public Class ClearDataTests
    ' The top of the first white row drawn below the header band, in the name column.
    Private Shared Function FirstRow(game As Game) As Integer
        Dim shot As Bitmap = game.Shot()
        Return Enumerable.Range(40, 440).First(Function(y) Game.Shows(shot, New Rectangle(19, y, 120, 1), Function(c) c.ToArgb() = Color.White.ToArgb()))
    End Function

    ' Job 9: クリアデータ draws each record of CS.dat under the header; W scrolls down, faster with
    ' Space; an empty CS.dat leaves the header alone; Enter returns to the title.
    <Fact>
    Public Sub ClearDataListsTheRecordsAndScrolls()
        Using game As New Game()
            EndingTests.ResumeSaved(game)
            game.Quit(False)
            File.WriteAllLines(game.DataFile("CS.dat"), {"ALICE,1200,3,1,2026/12/01 10:00:00", "BOB,900,3,0,2026/12/02 11:00:00"})
            game.Start()
            For Each key As String In {"s", "s"}
                game.Press(key, 100)
                Threading.Thread.Sleep(300)
            Next
            game.Press("Return", 100)
            Threading.Thread.Sleep(1000)
            Dim header As New Rectangle(19, 19, 120, 18)
            Assert.True(Game.Shows(game.Shot(), header, Function(c) c.ToArgb() = Color.White.ToArgb()))
            Dim top As Integer = FirstRow(game)
            Assert.InRange(top, 38, 45)

            game.Press("w", 300)
            Dim slow As Integer = FirstRow(game) - top
            game.Press("space w", 300)
            Dim fast As Integer = FirstRow(game) - top - slow
            Assert.True(slow > 0 AndAlso fast > 2 * slow, $"scrolled {slow} then {fast}")

            File.WriteAllText(game.DataFile("CS.dat"), "")
            Threading.Thread.Sleep(300)
            Dim empty As Bitmap = game.Shot()
            Assert.True(Game.Shows(empty, header, Function(c) c.ToArgb() = Color.White.ToArgb()))
            Assert.False(Game.Shows(empty, New Rectangle(0, 40, 640, 440), Function(c) c.ToArgb() = Color.White.ToArgb()))
            game.Press("Return", 100)
            Assert.True(Game.WaitFor(Function() game.Screen() = &H80))
        End Using
    End Sub
End Class
