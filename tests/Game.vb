' Starts the real game in its own copy of the output folder, with its own HOME, under the X display
' of the test run, and drives it with xdotool as a player would.
Public NotInheritable Class Game
    Implements IDisposable

    Public Const Settings As String = "1,True,True,3,True,True,False,RePlay1.dat,TESTPLAYER"
    ' Where the title menu's cursor is drawn.
    Public Shared ReadOnly TitleCursor As New Rectangle(235, 400, 16, 18)
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ocha-" & Guid.NewGuid().ToString("N"))
    Private Process As Process
    Private Window As String

    ' settings: the nine lines of Data\setting.dat, comma-separated.
    Public Sub New(Optional setting As String = Settings)
        Dim output As String = Path.Combine(Root, "src", "bin", "Debug", "net48")
        For Each file As String In Directory.GetFiles(output)
            CopyTo(file, Folder)
        Next
        For Each part As String In {"Aka", "Data"}
            For Each file As String In Directory.GetFiles(Path.Combine(Root, "src", part))
                CopyTo(file, Path.Combine(Folder, part))
            Next
        Next
        File.WriteAllLines(DataFile("setting.dat"), setting.Split(","c))
        Start()
    End Sub

    ' Starts the program from its folder, as the README does, and waits for its window.
    Public Sub Start()
        Dim info As New ProcessStartInfo("mono", "お茶シューティング.exe") With {.WorkingDirectory = Folder, .UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("HOME") = Path.Combine(Folder, "home")
        Process = Process.Start(info)
        Assert.True(WaitFor(Function() Windows().Length = 1), "the game window did not open")
        Window = Windows()(0)
        Threading.Thread.Sleep(1000)
    End Sub

    ' Enter on the title, then the first frames of the stage in the replay.
    Public Sub NewGame()
        Press("Return")
        Assert.True(WaitFor(Function() Replay().Length > 2), "no stage started")
    End Sub

    ' Escape in play, then YES (save) or NO on the save menu; either ends the program.
    Public Sub Quit(save As Boolean)
        Press("Escape")
        Threading.Thread.Sleep(800)
        If Not save Then Press("s")
        Press("Return")
        Assert.True(Exited(), "the program did not end")
    End Sub

    Public Function DataFile(name As String) As String
        Return Path.Combine(Folder, "Data", name)
    End Function

    ' Writes Data\MapN.dat with the given column count and enemies (row, column, enemy number).
    Public Sub WriteMap(number As Integer, columns As Integer, ParamArray cells As (Row As Integer, Column As Integer, Enemy As Integer)())
        Dim map(23, columns - 1) As Integer
        For Each cell In cells
            map(cell.Row - 1, cell.Column - 1) = cell.Enemy
        Next
        Dim lines As New List(Of String) From {columns.ToString()}
        lines.AddRange(Enumerable.Range(0, 24).Select(Function(row) String.Join(".", Enumerable.Range(0, columns).Select(Function(column) map(row, column)))))
        File.WriteAllLines(DataFile("Map" & number & ".dat"), lines)
    End Sub

    ' Holds the keys (xdotool names, space-separated) down for a few frames, and lets go of them
    ' in the reverse order.
    Public Sub Press(keys As String, Optional milliseconds As Integer = 200)
        KeyDown(keys)
        Threading.Thread.Sleep(milliseconds)
        KeyUp(keys)
        Threading.Thread.Sleep(100)
    End Sub

    Public Sub KeyDown(keys As String)
        Xdotool("keydown " & keys)
    End Sub

    Public Sub KeyUp(keys As String)
        Xdotool("keyup " & String.Join(" ", keys.Split(" "c).Reverse()))
    End Sub

    ' Types the text and Enter into the dialog that opens, and waits for that dialog to close.
    Public Sub Answer(Optional text As String = "")
        Assert.True(WaitFor(AddressOf DialogOpen), "no dialog opened")
        Dim dialog As String = Windows().First(Function(w) w <> Window)
        Threading.Thread.Sleep(500)
        If text <> "" Then Xdotool("type --delay 30 " & text)
        Xdotool("key Return")
        Assert.True(WaitFor(Function() Not Windows().Contains(dialog)), "the dialog stayed open")
    End Sub

    ' Opens the debug console (F3) and enters one command.
    Public Sub Command(text As String)
        Press("F3")
        Answer(text)
    End Sub

    Public Function DialogOpen() As Boolean
        Return Windows().Length > 1
    End Function

    ' Whether any pixel of the shot inside the rectangle passes the test.
    Public Shared Function Shows(shot As Bitmap, area As Rectangle, test As Func(Of Color, Boolean)) As Boolean
        For y As Integer = area.Top To area.Bottom - 1
            For x As Integer = area.Left To area.Right - 1
                If test(shot.GetPixel(x, y)) Then Return True
            Next
        Next
        Return False
    End Function

    ' The pixels of the shot inside the rectangle, column by column.
    Public Shared Function Pixels(shot As Bitmap, area As Rectangle) As Integer()
        Return Enumerable.Range(area.X, area.Width).SelectMany(Function(x) Enumerable.Range(area.Y, area.Height).Select(Function(y) shot.GetPixel(x, y).ToArgb())).ToArray()
    End Function

    ' Which full-screen picture is shown: each placeholder is one colour, read at (10, 10).
    Public Function Screen() As Integer
        Return Pixel(Shot(), 10, 10)
    End Function

    ' Whether the title picture is shown with the menu's cursor drawn on it.
    Public Function OnTitle() As Boolean
        Dim shot As Bitmap = Me.Shot()
        Return Pixel(shot, 10, 10) = &H80 AndAlso Shows(shot, TitleCursor, Function(c) c.ToArgb() = Color.White.ToArgb())
    End Function

    Public Shared Function Pixel(shot As Bitmap, x As Integer, y As Integer) As Integer
        Return shot.GetPixel(x, y).ToArgb() And &HFFFFFF
    End Function

    Public Function Replay(Optional name As String = "RePlay1.dat") As String()
        Using stream As New FileStream(DataFile(name), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), reader As New StreamReader(stream)
            Return reader.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ' The last replay line: Px, Py, BallPattern and the fire flag of the latest frame.
    Public Function LastFrame() As Double()
        Return Replay().Last().Split(","c).Select(Function(v) Double.Parse(v)).ToArray()
    End Function

    ' The window's picture as it is now.
    Public Function Shot() As Bitmap
        Dim file As String = Path.Combine(Folder, "shot.png")
        Run("import", "-window " & Window & " " & file)
        Using loaded As New Bitmap(file)
            Return New Bitmap(loaded)
        End Using
    End Function

    ' The values that My.Settings saved in user.config under the game's HOME; none before a save.
    Public Function Saved() As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        Dim home As String = Path.Combine(Folder, "home")
        If Not Directory.Exists(home) Then Return values
        For Each file As String In Directory.GetFiles(home, "user.config", SearchOption.AllDirectories)
            For Each setting In XElement.Load(file).Descendants("setting")
                values(setting.Attribute("name").Value) = setting.Element("value").Value.Trim()
            Next
        Next
        Return values
    End Function

    Public Function Exited(Optional seconds As Integer = 10) As Boolean
        Return Process.WaitForExit(seconds * 1000)
    End Function

    Public Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If clock.Elapsed.TotalSeconds > seconds Then Return False
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Process.HasExited Then Process.Kill()
        Process.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub

    Private Shared Function Windows() As String()
        Return Run("xdotool", "search --onlyvisible --name .").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Sub Xdotool(arguments As String)
        Run("xdotool", arguments)
    End Sub

    Private Shared Function Run(program As String, arguments As String) As String
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using started As Process = Process.Start(info)
            Dim text As String = started.StandardOutput.ReadToEnd()
            started.WaitForExit()
            Return text
        End Using
    End Function

    Private Shared Sub CopyTo(file As String, folder As String)
        Directory.CreateDirectory(folder)
        IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
    End Sub
End Class
