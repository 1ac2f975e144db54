' A stand-in for DX Library, the Windows-only native game library that the game is written on.
' It holds only the members and constants that the game calls. It draws into one 640x480 window
' with Windows Forms and System.Drawing, reads the keyboard from that window's key events, and has
' no sound device: sounds are kept as playing, and nothing is heard.
Namespace DxLibDLL
    Public Class DX
        Public Const [TRUE] As Integer = 1
        Public Const [FALSE] As Integer = 0
        Public Const DX_SCREEN_BACK As Integer = -2
        Public Const DX_PLAYTYPE_BACK As Integer = 1
        Public Const DX_PLAYTYPE_LOOP As Integer = 3
        Public Const DX_GRAPH_FILTER_INVERT As Integer = 6

        ' The key codes are those of Windows Forms, which the window's key events report.
        Public Const KEY_INPUT_ESCAPE As Integer = Keys.Escape
        Public Const KEY_INPUT_RETURN As Integer = Keys.Return
        Public Const KEY_INPUT_SPACE As Integer = Keys.Space
        Public Const KEY_INPUT_UP As Integer = Keys.Up
        Public Const KEY_INPUT_DOWN As Integer = Keys.Down
        Public Const KEY_INPUT_LEFT As Integer = Keys.Left
        Public Const KEY_INPUT_RIGHT As Integer = Keys.Right
        Public Const KEY_INPUT_A As Integer = Keys.A
        Public Const KEY_INPUT_D As Integer = Keys.D
        Public Const KEY_INPUT_F As Integer = Keys.F
        Public Const KEY_INPUT_I As Integer = Keys.I
        Public Const KEY_INPUT_K As Integer = Keys.K
        Public Const KEY_INPUT_N As Integer = Keys.N
        Public Const KEY_INPUT_R As Integer = Keys.R
        Public Const KEY_INPUT_S As Integer = Keys.S
        Public Const KEY_INPUT_W As Integer = Keys.W
        Public Const KEY_INPUT_X As Integer = Keys.X
        Public Const KEY_INPUT_Z As Integer = Keys.Z
        Public Const KEY_INPUT_F3 As Integer = Keys.F3
        Public Const KEY_INPUT_F7 As Integer = Keys.F7
        Public Const KEY_INPUT_F8 As Integer = Keys.F8
        Public Const KEY_INPUT_F12 As Integer = Keys.F12

        Private Const ScreenWidth As Integer = 640
        Private Const ScreenHeight As Integer = 480
        Private Const LineHeight As Integer = 19
        Private Shared ReadOnly FrameTicks As Long = Stopwatch.Frequency \ 60

        Private Shared Window As Form
        Private Shared Closed As Boolean
        Private Shared Refocus As Boolean
        ''' <summary>
        ''' The stub starts in windowed mode, unlike DX Library, which starts full screen until
        ''' ChangeWindowMode is called with TRUE before DxLib_Init.
        ''' </summary>
        Private Shared Windowed As Boolean = True
        Private Shared Title As String = ""
        Private Shared ReadOnly Back As New Bitmap(ScreenWidth, ScreenHeight)
        Private Shared ReadOnly Front As New Bitmap(ScreenWidth, ScreenHeight)
        Private Shared ReadOnly BackGraphics As Graphics = Graphics.FromImage(Back)
        Private Shared ReadOnly TextFont As New Font(FontFamily.GenericSansSerif, 16, GraphicsUnit.Pixel)
        Private Shared Background As Color = Color.Black
        Private Shared TransColor As Color = Color.Black
        ' Handle 0 is never given out: the game's handle variables hold 0 before their first load.
        Private Shared ReadOnly Graphs As New List(Of Bitmap) From {Nothing}
        Private Shared ReadOnly GraphTransColors As New List(Of Color) From {Color.Black}
        Private Shared ReadOnly Pictures As New Dictionary(Of String, Bitmap)
        Private Shared ReadOnly Held As New HashSet(Of Integer)
        Private Shared ReadOnly Sounds As New List(Of String)
        Private Shared ReadOnly Playing As New HashSet(Of Integer)
        Private Shared ReadOnly Clock As Stopwatch = Stopwatch.StartNew()
        Private Shared NextFrame As Long

        Public Shared Function DxLib_Init() As Integer
            If Window IsNot Nothing Then Return 0
            Try
                Window = New Form With {.Text = Title, .KeyPreview = True, .MaximizeBox = False,
                    .StartPosition = FormStartPosition.CenterScreen, .BackColor = Color.Black}
                AddHandler Window.KeyDown, Sub(sender, e) Held.Add(e.KeyCode)
                AddHandler Window.KeyUp, Sub(sender, e) Held.Remove(e.KeyCode)
                ' A dialog that takes the focus also takes the key releases, so no key stays down;
                ' once the dialog has closed, the window takes the focus back.
                AddHandler Window.LostFocus, Sub(sender, e)
                                                 Held.Clear()
                                                 Refocus = Application.OpenForms.Count > 1
                                             End Sub
                AddHandler Window.Paint, Sub(sender, e) Present(e.Graphics)
                AddHandler Window.FormClosed, Sub(sender, e) Closed = True
                Closed = False
                ApplyWindowMode()
                Window.Show()
                Window.Activate()
                Application.DoEvents()
                Return 0
            Catch ex As Exception
                Window = Nothing
                Return -1
            End Try
        End Function

        Public Shared Function DxLib_End() As Integer
            If Window IsNot Nothing Then
                Window.Close()
                Window.Dispose()
                Window = Nothing
            End If
            Return 0
        End Function

        Public Shared Function ProcessMessage() As Integer
            PumpMessages()
            Return If(Closed OrElse Window Is Nothing, -1, 0)
        End Function

        Public Shared Function ChangeWindowMode(flag As Integer) As Integer
            Windowed = flag <> [FALSE]
            If Window IsNot Nothing Then ApplyWindowMode()
            Return 0
        End Function

        Public Shared Function GetWindowModeFlag() As Integer
            Return If(Windowed, [TRUE], [FALSE])
        End Function

        Public Shared Function SetWindowText(text As String) As Integer
            Title = text
            If Window IsNot Nothing Then Window.Text = text
            Return 0
        End Function

        ''' <summary>
        ''' The screen argument is ignored, and every drawing call goes to the back buffer that
        ''' ScreenFlip shows. In DX Library, SetDrawScreen picks the screen that later drawing goes
        ''' to, so a front-screen target would show drawing at once.
        ''' </summary>
        Public Shared Function SetDrawScreen(screen As Integer) As Integer
            Return 0
        End Function

        Public Shared Function SetBackgroundColor(red As Integer, green As Integer, blue As Integer) As Integer
            Background = Color.FromArgb(Clamp(red), Clamp(green), Clamp(blue))
            Return 0
        End Function

        Public Shared Function ClearDrawScreen() As Integer
            BackGraphics.Clear(Background)
            Return 0
        End Function

        ' Shows the back buffer in the window, then waits so that frames come at about 60 a second.
        Public Shared Function ScreenFlip() As Integer
            Using g As Graphics = Graphics.FromImage(Front)
                g.DrawImageUnscaled(Back, 0, 0)
            End Using
            If Window IsNot Nothing AndAlso Not Closed Then
                Using g As Graphics = Window.CreateGraphics()
                    Present(g)
                End Using
            End If
            Dim now As Long = Clock.ElapsedTicks
            If NextFrame > now Then
                Threading.Thread.Sleep(CInt((NextFrame - now) * 1000 \ Stopwatch.Frequency))
                NextFrame += FrameTicks
            Else
                NextFrame = now + FrameTicks
            End If
            Application.DoEvents()
            Return 0
        End Function

        Public Shared Function GetColor(red As Integer, green As Integer, blue As Integer) As UInteger
            Return CUInt(Clamp(red) << 16 Or Clamp(green) << 8 Or Clamp(blue))
        End Function

        Public Shared Function DrawString(x As Integer, y As Integer, text As String, color As UInteger) As Integer
            Using brush As New SolidBrush(ToColor(color))
                Dim row As Integer = y
                For Each line As String In text.Replace(vbCrLf, vbLf).Split(ChrW(10))
                    BackGraphics.DrawString(line, TextFont, brush, x, row)
                    row += LineHeight
                Next
            End Using
            Return 0
        End Function

        Public Shared Function DrawBox(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, color As UInteger, fillFlag As Integer) As Integer
            Return DrawPolygon({New Point(x1, y1), New Point(x2, y1), New Point(x2, y2), New Point(x1, y2)}, color, fillFlag)
        End Function

        Public Shared Function DrawQuadrangle(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, x3 As Integer, y3 As Integer, x4 As Integer, y4 As Integer, color As UInteger, fillFlag As Integer) As Integer
            Return DrawPolygon({New Point(x1, y1), New Point(x2, y2), New Point(x3, y3), New Point(x4, y4)}, color, fillFlag)
        End Function

        Public Shared Function SetTransColor(red As Integer, green As Integer, blue As Integer) As Integer
            TransColor = Color.FromArgb(Clamp(red), Clamp(green), Clamp(blue))
            Return 0
        End Function

        ' Loads an image from a path relative to the working folder; -1 when it can't be read. The
        ' game loads some pictures on every frame, so each file is read once and its handles share
        ' the picture.
        Public Shared Function LoadGraph(fileName As String) As Integer
            Dim path As String = LocalPath(fileName)
            If Not File.Exists(path) Then Return -1
            If Not Pictures.ContainsKey(path) Then
                Try
                    Using loaded As New Bitmap(path)
                        Pictures(path) = New Bitmap(loaded)
                    End Using
                Catch ex As ArgumentException
                    Return -1
                End Try
            End If
            Dim handle As Integer = Graphs.IndexOf(Nothing, 1)
            If handle < 0 Then
                handle = Graphs.Count
                Graphs.Add(Nothing)
                GraphTransColors.Add(TransColor)
            End If
            Graphs(handle) = Pictures(path)
            GraphTransColors(handle) = TransColor
            Return handle
        End Function

        ' Frees the handle; a later LoadGraph gives its number out again.
        Public Shared Function DeleteGraph(grHandle As Integer) As Integer
            If Not IsGraph(grHandle) Then Return -1
            Graphs(grHandle) = Nothing
            Return 0
        End Function

        Public Shared Function DrawGraph(x As Integer, y As Integer, grHandle As Integer, transFlag As Integer) As Integer
            If Not IsGraph(grHandle) Then Return -1
            Dim image As Bitmap = Graphs(grHandle)
            If transFlag = [FALSE] Then
                BackGraphics.DrawImageUnscaled(image, x, y)
            Else
                Using attributes As New Imaging.ImageAttributes()
                    Dim key As Color = GraphTransColors(grHandle)
                    attributes.SetColorKey(key, key)
                    BackGraphics.DrawImage(image, New Rectangle(x, y, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes)
                End Using
            End If
            Return 0
        End Function

        ' Only the invert filter is called: it changes the image of that handle itself.
        Public Shared Function GraphFilter(grHandle As Integer, filterType As Integer) As Integer
            If Not IsGraph(grHandle) OrElse filterType <> DX_GRAPH_FILTER_INVERT Then Return -1
            Dim image As New Bitmap(Graphs(grHandle))
            Graphs(grHandle) = image
            For py As Integer = 0 To image.Height - 1
                For px As Integer = 0 To image.Width - 1
                    Dim c As Color = image.GetPixel(px, py)
                    image.SetPixel(px, py, Color.FromArgb(c.A, 255 - c.R, 255 - c.G, 255 - c.B))
                Next
            Next
            Return 0
        End Function

        ' 1 while the key is held down in the window, else 0. The window's pending messages are
        ' handled first, so that a loop that calls nothing else still sees the keyboard as it is.
        Public Shared Function CheckHitKey(keyCode As Integer) As Integer
            PumpMessages()
            Return If(Held.Contains(keyCode), 1, 0)
        End Function

        Public Shared Function LoadSoundMem(fileName As String) As Integer
            If Not File.Exists(LocalPath(fileName)) Then Return -1
            Sounds.Add(fileName)
            Return Sounds.Count - 1
        End Function

        Public Shared Function PlaySoundMem(soundHandle As Integer, playType As Integer, topPositionFlag As Integer) As Integer
            If soundHandle < 0 OrElse soundHandle >= Sounds.Count OrElse Sounds(soundHandle) Is Nothing Then Return -1
            Playing.Add(soundHandle)
            Return 0
        End Function

        ' Stops the sound and frees its handle.
        Public Shared Function DeleteSoundMem(soundHandle As Integer) As Integer
            If soundHandle < 0 OrElse soundHandle >= Sounds.Count OrElse Sounds(soundHandle) Is Nothing Then Return -1
            Playing.Remove(soundHandle)
            Sounds(soundHandle) = Nothing
            Return 0
        End Function

        Public Shared Function StopSoundMem(soundHandle As Integer) As Integer
            Return If(Playing.Remove(soundHandle), 0, -1)
        End Function

        ' Plays a file once without a handle; with no sound device there is nothing to keep.
        Public Shared Function PlaySoundDX(fileName As String, playType As Integer) As Integer
            Return If(File.Exists(LocalPath(fileName)), 0, -1)
        End Function

        Private Shared Function IsGraph(grHandle As Integer) As Boolean
            Return grHandle > 0 AndAlso grHandle < Graphs.Count AndAlso Graphs(grHandle) IsNot Nothing
        End Function

        Private Shared Sub PumpMessages()
            Application.DoEvents()
            If Refocus AndAlso Window IsNot Nothing AndAlso Application.OpenForms.Count = 1 Then
                Refocus = False
                Window.Activate()
                Window.Focus()
            End If
        End Sub

        Private Shared Function DrawPolygon(points As Point(), color As UInteger, fillFlag As Integer) As Integer
            If fillFlag = [FALSE] Then
                Using pen As New Pen(ToColor(color))
                    BackGraphics.DrawPolygon(pen, points)
                End Using
            Else
                Using brush As New SolidBrush(ToColor(color))
                    BackGraphics.FillPolygon(brush, points)
                End Using
            End If
            Return 0
        End Function

        ' Windowed: a 640x480 client area. Full screen: the whole screen, the picture scaled to it.
        Private Shared Sub ApplyWindowMode()
            If Windowed Then
                Window.FormBorderStyle = FormBorderStyle.FixedSingle
                Window.ClientSize = New Size(ScreenWidth, ScreenHeight)
            Else
                Window.FormBorderStyle = FormBorderStyle.None
                Window.Bounds = Screen.PrimaryScreen.Bounds
            End If
            Window.Invalidate()
        End Sub

        Private Shared Sub Present(g As Graphics)
            g.DrawImage(Front, Window.ClientRectangle)
        End Sub

        Private Shared Function ToColor(color As UInteger) As Color
            Return Drawing.Color.FromArgb(CInt(color >> 16 And 255UI), CInt(color >> 8 And 255UI), CInt(color And 255UI))
        End Function

        Private Shared Function Clamp(value As Integer) As Integer
            Return Math.Max(0, Math.Min(255, value))
        End Function

        Private Shared Function LocalPath(fileName As String) As String
            Return fileName.Replace("\"c, Path.DirectorySeparatorChar)
        End Function
    End Class
End Namespace
