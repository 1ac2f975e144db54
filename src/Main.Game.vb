Imports DxLibDLL
Imports System.IO
Imports Thread = System.Threading.Thread

Partial Module Main
    ''' <summary>
    ''' Runs the main thread in a single-threaded apartment, which the MsgBox and InputBox dialogs
    ''' used here run on.
    ''' </summary>
    <STAThread>
    Public Sub Main()
        ' Once a second, the frame count kept in FPS is copied to FPSNum for the display and
        ' started again.
        Task.Run(Sub()
                     ' Task.Run puts this loop on a thread-pool thread, which is a background
                     ' thread, so it does not keep the process alive. It has no exit and is
                     ' started before the start label, so it keeps running through every return to
                     ' the title.
                     Do
                         Thread.Sleep(1000)
                         FPSNum = FPS
                         FPS = 0
                     Loop
                 End Sub)

' Every return to the title comes back here: from the ending, the end of a replay and
' game over. That re-runs initialization, reloads BGM and settings, and resets Score,
' HP and MAPNUMS.
start:
        ' On failure, Main returns at once, which ends the program. This call is reached again on
        ' every jump back to start.
        If DX.DxLib_Init() = -1 Then
            MsgBox("DXライブラリの初期化に失敗しました。")
            Exit Sub    ' DXライブラリの初期化に失敗また初期化が行なえないときに、すぐ終了する
        End If

        ' Stops and frees the BGM of the previous pass before its handle variable is replaced.
        DX.DeleteSoundMem(B12)
        DX.DeleteSoundMem(B34)
        DX.DeleteSoundMem(B56)
        DX.DeleteSoundMem(B78)
        DX.DeleteSoundMem(Bend)
        DX.DeleteSoundMem(BDANMA)
        ' These sound paths are relative, unlike the Data files, which are built from AppPath().
        ' The handles stay in module fields and are started or stopped by the stage Select in the
        ' stage loop.
        B12 = DX.LoadSoundMem("BGM\12.mp3")
        B34 = DX.LoadSoundMem("BGM\34.mp3")
        B56 = DX.LoadSoundMem("BGM\56.mp3")
        B78 = DX.LoadSoundMem("BGM\78.mp3")
        Bend = DX.LoadSoundMem("BGM\ending.mp3")
        BDANMA = DX.LoadSoundMem("BGM\danmaku.mp3")
        ' A fixed seed gives the same Rnd sequence on every pass through start. Replay lines hold
        ' only player input, so playback follows the recorded run only while every Rnd call comes
        ' in the same order as when it was recorded.
        RandomSeed = New Random(2929)
        ' ReNum is the playback line counter. It must restart at 0 for each run.
        ReNum = 0
        ' With COM on, auto-fire starts enabled. F8 can still toggle it. The COM steering in the
        ' frame loop also rewrites BallActive while a lull of number 42 is running.
        If COM Then
            BallActive = True
        End If
        ' setting.dat is read as nine lines in this fixed order: window mode, FPS display, map
        ' progress bar, continues, continue display, record, play back, replay file name, name.
        ' Inserting or reordering lines shifts every later value. Each line is converted
        ' implicitly to its variable's type, and a missing file throws here.
        Using rs As New StreamReader(AppPath() & "Data\setting.dat")
            WindowMode = rs.ReadLine()
            FPSon = rs.ReadLine()
            MapSs = rs.ReadLine()
            Cont = rs.ReadLine()
            ' ContMax keeps the starting number of continues. It is written with the remaining
            ' Cont into the clear record.
            ContMax = Cont
            ContBo = rs.ReadLine()
            ReplayON = rs.ReadLine()
            RePlayPlay = rs.ReadLine()
            ReplayFile = rs.ReadLine()
            PlayerName = rs.ReadLine()
        End Using
        ' This finds a replay name not yet in use. The name from setting.dat is tried first, then
        ' RePlay1.dat, RePlay2.dat and so on. For example, if the setting names RePlay1.dat and
        ' RePlay1.dat to RePlay2.dat exist, the loop stops at RePlay3.dat.
        If ReplayON Then
            ' Rep counts the numbered candidates. The loop exits only on a name that does not yet
            ' exist, so it ends with a free name in ReplayFile.
            Rep = 1
            Do Until False
                If File.Exists(AppPath() & "Data\" & ReplayFile) Then
                    ReplayFile = "RePlay" & Rep & ".dat"
                    Rep += 1
                Else
                    Exit Do
                End If
            Loop
            ' Creates the chosen file empty, so that the header and the per-frame appends start
            ' from nothing.
            Using ws As New StreamWriter(AppPath() & "Data\" & ReplayFile, False)
                ws.Write("")
            End Using
        End If
        ' These are the values of BallPattern 0 in the tables where the pattern changes.
        BallOuch = 3
        BallSleep = 12
        ' WindowMode comes from the first line of setting.dat. F12 in the frame loop can switch
        ' the mode later, and this value is applied again on each pass through start.
        DX.ChangeWindowMode(WindowMode)
        DX.SetWindowText("お茶シューティング")
        KuzuB = 0
        Score = 0
        HP = 100
        ' These reset the run on every pass through start. Resuming from save data then overwrites
        ' HP, Score, MAPNUMS, MX, Px and Py in the title menu.
        MAPNUMS = 0
        Dim SaikaiFlag As Boolean = True
        Dim SaikaiChangeColor As Boolean = False
        Dim SaikaiColor As UInteger = DX.GetColor(255, 255, 255)
        DX.DeleteGraph(Title)
        ' The title image is reloaded on each pass, so an F7 inversion from an earlier pass does
        ' not carry over. That matches SaikaiChangeColor and SaikaiColor starting as false and
        ' white just above.
        Title = DX.LoadGraph("Aka\title.png")
        ' The title loop has no frame wait of its own. The sleeps after a key press stop one held
        ' press from moving the cursor several rows, because CheckHitKey reports the held state on
        ' every pass.
        Do Until False
            ' Each pass redraws the whole title, polls the keys and flips the screen. The loop has
            ' no wait of its own apart from ScreenFlip and the key-press sleeps.
            DX.ClearDrawScreen()
            DX.DrawGraph(0, 0, Title, DX.FALSE)
            ' Without save data only one item is drawn, and Enter starts a new run whatever
            ' StartInt holds.
            If My.Settings.OKSAVEDATA Then
                If My.Settings.HappiOK = False Then
                    DX.DrawString(255, 380, "最初から始める" & vbCrLf & "途中から始める" & vbCrLf & "クリアデータ", SaikaiColor)
                Else
                    DX.DrawString(255, 380, "最初から始める" & vbCrLf & "途中から始める" & vbCrLf & "クリアデータ" & vbCrLf & "ハピネスモード", SaikaiColor)
                End If
                ' The cursor sits one text row of 19 px per item below 381. For example, StartInt
                ' 2 puts it at y 419, beside the third item.
                DX.DrawString(235, 381 + StartInt * 19, "●", SaikaiColor)
            Else
                DX.DrawString(235, 400, "●最初から始める", SaikaiColor)
            End If
            DX.ScreenFlip()
            If DX.CheckHitKey(DX.KEY_INPUT_W) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_UP) = 1 Then
                ' Up stops at 0, the first item. The 200 ms pause runs only when the cursor
                ' actually moves, so holding Up at the top adds no delay.
                If StartInt > 0 Then
                    StartInt -= 1
                    Thread.Sleep(200)
                End If
            End If
            ' StartInt may reach 3 only once HappiOK is set, matching the fourth menu item drawn
            ' above.
            If My.Settings.HappiOK = False Then
                If DX.CheckHitKey(DX.KEY_INPUT_S) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_DOWN) = 1 Then
                    ' Without HappiOK, Down stops at 2, the clear-data item, because only three
                    ' items are drawn.
                    If StartInt < 2 Then
                        StartInt += 1
                        Thread.Sleep(200)
                    End If
                End If
            Else
                If DX.CheckHitKey(DX.KEY_INPUT_S) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_DOWN) = 1 Then
                    If StartInt < 3 Then
                        StartInt += 1
                        Thread.Sleep(200)
                    End If
                End If
            End If

            If DX.CheckHitKey(DX.KEY_INPUT_ESCAPE) = 1 Then
                ' Escape on the title shuts the library down and then ends the process with End,
                ' so nothing after this runs.
                DX.DxLib_End()
                End
            End If

            ' GraphFilter inverts the loaded title image itself. A second press therefore inverts
            ' it back, and the text colour flips between white and black to stay readable.
            If DX.CheckHitKey(DX.KEY_INPUT_F7) = 1 Then
                DX.GraphFilter(Title, DX.DX_GRAPH_FILTER_INVERT)
                SaikaiChangeColor = Not SaikaiChangeColor
                If SaikaiChangeColor Then
                    SaikaiColor = DX.GetColor(0, 0, 0)
                Else
                    SaikaiColor = DX.GetColor(255, 255, 255)
                End If

                Thread.Sleep(250)
            End If
            '終了処理
            If DX.ProcessMessage() = -1 Then
                End
            End If
            ' Enter is polled without a pause, so a held key keeps selecting on every pass.
            If DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1 Then
                ' With save data, the choice follows StartInt. Every branch that leaves the loop
                ' sets Happi first, so a Happi run does not carry over into a normal one.
                If My.Settings.OKSAVEDATA Then
                    ' StartInt is kept when the title is re-entered through the start label, so
                    ' the cursor reappears where it was left.
                    Select Case StartInt
                        Case 0
                            ' A new run keeps the HP, Score and MAPNUMS reset above. The stage
                            ' loop raises MAPNUMS from 0 to 1, so the first map read is
                            ' Data\Map1.dat.
                            MX = 0
                            Happi = False
                            Exit Do
                        Case 1
                            With My.Settings
                                If .OKSAVEDATA Then
                                    HP = .HP
                                    Score = .Score
                                    ' MX and MapNum are saved as they were and loaded one lower.
                                    ' MAPNUMS is raised by one before the map loads, and MX
                                    ' by one before a column spawns. The resumed run
                                    ' therefore reloads the saved stage and spawns the saved
                                    ' column again.
                                    MX = .MX - 1
                                    MAPNUMS = .MapNum - 1
                                    Py = .PY
                                    Px = .PX
                                End If
                            End With
                            ' SaveOn stops the stage start from overwriting the restored Px, Py and MX with
                            ' start values. It is cleared there, so only the first stage after
                            ' resuming keeps them.
                            SaveOn = True
                            ' The resumed run plays in normal mode because the save written from
                            ' the pause menu does not record Happi.
                            Happi = False
                            Exit Do
                        Case 2
                            ' No Exit Do, so the title is shown again after ClearDataShow returns.
                            ClearDataShow()
                        Case 3
                            ' Happi mode starts like a new run. Happi then changes firing, skips
                            ' stage 9 and moves the ending to stage 11 further on.
                            Happi = True
                            MX = 0
                            Exit Do
                    End Select
                Else
                    ' Without save data the menu has a single item, so Enter starts a new run from
                    ' stage 1.
                    MX = 0
                    Exit Do
                End If

            End If

        Loop
        DX.ClearDrawScreen()
        ' The loading text stays on screen while the replay header is handled and the first map is
        ' read.
        DX.DrawString(0, 0, "NowLoading...", DX.GetColor(255, 255, 255))
        DX.ScreenFlip()
        DX.SetTransColor(0, 0, 0)    ' DrawModiGraph() を使って変形描画する画像は、透過色を有効にしなければならない
        If ReplayON Then
            ' Without an append flag, this StreamWriter overwrites the file, so the header becomes
            ' its first line. It holds HP, Score, MX, MAPNUMS, Py and Px as the title menu left
            ' them. For a resume, those are the saved values, with MX and MAPNUMS already one
            ' lower.
            Using ws As New StreamWriter(AppPath() & "Data\" & ReplayFile)
                ws.WriteLine(HP & "," & Score & "," & MX & "," & MAPNUMS & "," & Py & "," & Px)
            End Using
        End If
        If RePlayPlay Then
            Using rs As New StreamReader(AppPath() & "Data\" & ReplayFile)
                ' Header fields in order are HP, Score, MX, MAPNUMS, Py, Px, matching the write
                ' above. Each string is converted to the target variable's type on assignment.
                RePlayLoad = rs.ReadLine().Split(",")
                HP = RePlayLoad(0)
                Score = RePlayLoad(1)
                MX = RePlayLoad(2)
                MAPNUMS = RePlayLoad(3)
                Py = RePlayLoad(4)
                Px = RePlayLoad(5)
            End Using
        End If
        ' One pass of this loop per stage. The inner loop is the per-frame loop.
        Do Until False

            ' Each stage starts with white item, enemy and bullet colours. From stage 11 the frame
            ' loop replaces them with random colours every frame.
            HPUPcolor = DX.GetColor(255, 255, 255)
            EnemyColor = DX.GetColor(255, 255, 255)
            EnemyBallColor = DX.GetColor(255, 255, 255)
            ' E30X is cleared for each stage. The band drain of pattern 11 therefore applies again
            ' until case 40 or attack 1 of number 42 sets it.
            E30X = False

            ' Every slot from 1 to Hr is reset for the new stage. Coordinates are parked at random
            ' negative values, far left of and above the 0-640 by 0-480 area that the edge tests
            ' in the frame loop use.
            For Hrx As Integer = 1 To Hr
                B(Hrx) = False
                Bx(Hrx) = -Int(Rnd() * 34567)
                By(Hrx) = -Int(Rnd() * 12345)
                Enemy(Hrx) = False
                EnemyNum(Hrx) = -Int(Rnd() * 100)
                Ex(Hrx) = -Int(Rnd() * 12345)
                Ey(Hrx) = -Int(Rnd() * 12345)
                Eb(Hrx) = 0
                ' Assigning Nothing to these numeric and Boolean slots stores 0 or False. The list
                ' is the same one that ALLCLEAR in Command resets, so the two must be kept in step
                ' when a table is added.
                Eh(Hrx) = Nothing
                EScore(Hrx) = 0
                Eg(Hrx) = "XBIEC"
                Es(Hrx) = Nothing
                Esy(Hrx) = Nothing
                Ebound(Hrx) = False
                EActiveBall(Hrx) = False
                EActiveBallName(Hrx) = ""
                EActiveBallNum(Hrx) = 0
                EBall(Hrx) = Nothing
                Ebx(Hrx) = -1234457
                Eby(Hrx) = -1234529
                Est(Hrx) = ""
                Ebxx(Hrx) = Nothing
                Ebyy(Hrx) = Nothing
                EbBound(Hrx) = False
                EBom(Hrx) = False
                EBomCoundDown(Hrx) = Nothing
            Next
            ' -1000 is the idle value for the death countdowns E11Sco and KuzuSco.
            E11Sco = -1000
            ' Only E11Sco and KuzuSco, and E18Sco a little further on, are returned to idle at a
            ' stage start. E23Sco, E28Sco and E32Sco keep their values from the previous stage.
            KuzuSco = -1000


            ' MAPNUMS is raised before the map file and BGM are chosen. That is why the resume
            ' from save data stores one less.
            MAPNUMS += 1
            ' In Happi mode stage 9 is skipped. This runs before the BGM Select, so stage 10
            ' plays its own track.
            If Happi And MAPNUMS = 9 Then
                MAPNUMS = 10
            End If
            ' The track changes only at stages 1, 3, 5, 7, 9, 10 and 11, so even stages keep the
            ' previous track.
            Select Case MAPNUMS
                Case 1
                    ' The last argument TRUE starts the track from its beginning, and
                    ' DX_PLAYTYPE_LOOP repeats it until StopSoundMem is called. Each later case
                    ' stops the tracks that earlier stages may have started before playing its
                    ' own.
                    DX.PlaySoundMem(B12, DX.DX_PLAYTYPE_LOOP, DX.TRUE)
                Case 3
                    DX.StopSoundMem(B12)
                    DX.PlaySoundMem(B34, DX.DX_PLAYTYPE_LOOP, DX.TRUE)
                Case 5
                    DX.StopSoundMem(B12)
                    DX.StopSoundMem(B34)
                    DX.PlaySoundMem(B56, DX.DX_PLAYTYPE_LOOP, DX.TRUE)
                Case 7
                    DX.StopSoundMem(B12)
                    DX.StopSoundMem(B34)
                    DX.StopSoundMem(B56)
                    DX.PlaySoundMem(B78, DX.DX_PLAYTYPE_LOOP, DX.TRUE)
                ' In a normal run stage 9 is reached here only as the ending. In Happi mode stage
                ' 9 is skipped, and stage 11 is the ending. Either way the ending track starts
                ' just before the ending screens.
                Case 9, 11
                    DX.StopSoundMem(B12)
                    DX.StopSoundMem(B34)
                    DX.StopSoundMem(B56)
                    DX.StopSoundMem(B78)
                    DX.StopSoundMem(BDANMA)
                    DX.PlaySoundMem(Bend, DX.DX_PLAYTYPE_LOOP, DX.TRUE)
                ' On the normal path only Happi mode reaches stage 10, and only stage 10 plays
                ' BDANMA.
                Case 10
                    DX.StopSoundMem(B12)
                    DX.StopSoundMem(B34)
                    DX.StopSoundMem(B56)
                    DX.StopSoundMem(B78)
                    DX.StopSoundMem(Bend)
                    DX.PlaySoundMem(BDANMA, DX.DX_PLAYTYPE_LOOP, DX.TRUE)
            End Select
            ' A normal run ends after stage 8, when MAPNUMS reaches 9. Happi mode ends after stage
            ' 10, when it reaches 11.
            If MAPNUMS = 9 Or (Happi And MAPNUMS = 11) Then
                ' The ending draws on a white background. Black is restored after the clear record
                ' is shown and before the jump back to start.
                DX.SetBackgroundColor(255, 255, 255)
                DX.ClearDrawScreen()
                Ending = DX.LoadGraph("Aka\Ending.png")
                DX.DrawGraph(0, 0, Ending, DX.TRUE)
                DX.ScreenFlip()
                System.Threading.Thread.Sleep(1000)
                ' CheckHitKey returns 1 while the key is held, which converts to True, so this
                ' waits for Enter. ProcessMessage keeps the window responsive while it waits, and
                ' a closed window ends the program.
                Do Until DX.CheckHitKey(DX.KEY_INPUT_RETURN)
                    If DX.ProcessMessage() = -1 Then
                        DX.DxLib_End()
                        End
                    End If
                Loop
                Thread.Sleep(500)
                ' Last is loaded only after the first Enter, and it is freed together with Ending
                ' once the scroll and the final wait are over.
                Dim Last As Integer = DX.LoadGraph("Aka\Last.png")
                ' The last image scrolls up 1 px every 20 ms for 1400 steps, about 28 s. Enter
                ' jumps straight to the final offset of -1400.
                For Lasts As Integer = 1 To 1400
                    DX.ClearDrawScreen()
                    ' Drawing at -Lasts moves the image up one pixel per step. After step n, the
                    ' image row at n is drawn at the top of the screen.
                    DX.DrawGraph(0, -Lasts, Last, DX.FALSE)
                    DX.ScreenFlip()
                    Thread.Sleep(20)
                    If DX.ProcessMessage() = -1 Then
                        End
                    End If
                    If DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1 Then
                        DX.ClearDrawScreen()
                        DX.DrawGraph(0, -1400, Last, DX.FALSE)
                        DX.ScreenFlip()
                        Exit For
                    End If
                Next
                Thread.Sleep(500)
                ' The 500 ms pause before this loop stops the Enter that skipped the scroll from
                ' also passing this wait at once.
                Do Until DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1
                    If DX.ProcessMessage() = -1 Then
                        DX.DxLib_End()
                        End
                    End If
                Loop
                Thread.Sleep(500)
                DX.DeleteGraph(Ending)
                DX.DeleteGraph(Last)
                DX.SetBackgroundColor(0, 0, 0)

                ' Appends one comma-separated clear record: name, score, starting continues,
                ' remaining continues, then the current time in the system's date format.
                Using sw As New StreamWriter(AppPath() & "Data\CS.dat", True)
                    ' ClearDataShow splits these lines on commas. It shows field 4, the time,
                    ' under the play-time heading, and fields 2 and 3 as the continue counts. A
                    ' comma inside PlayerName or the date text would shift every later field.
                    sw.WriteLine(PlayerName & "," & Score & "," & ContMax & "," & Cont & "," & Now())
                End Using
                ' HappiOpen.png is shown only on the first clear. HappiOK is then saved, which
                ' enables the fourth title item.
                If My.Settings.HappiOK = False Then
                    DX.ClearDrawScreen()
                    ' The handle from this LoadGraph goes straight to DrawGraph and is not kept in
                    ' a variable.
                    DX.DrawGraph(0, 0, DX.LoadGraph("Aka\HappiOpen.png"), DX.FALSE)
                    DX.ScreenFlip()
                    Do Until DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1
                        If DX.ProcessMessage() = -1 Then
                            DX.DxLib_End()
                            End
                        End If
                    Loop
                End If
                ' HappiOK is written and saved on every clear, not only the first, but the
                ' HappiOpen screen above is shown only on the first.
                My.Settings.HappiOK = True
                My.Settings.Save()
                Thread.Sleep(500)
                ' Jumping to start re-runs initialization, reloads setting.dat and the BGM, resets
                ' Score, HP and MAPNUMS, and returns to the title.
                GoTo start
            End If

            ' Map file layout: the first line is the column count (LastMX). It is followed by 24
            ' lines, one per row, each holding "."-separated cell values for columns 1 onward.
            ' Cells past LastMX are ignored and missing cells stay 0. Row r spawns at y = r*20-20
            ' so row 1 is y 0 and row 24 is y 460.
            Try
                ' Stage n reads Data\Map plus n plus .dat. For example, stage 3 reads
                ' Data\Map3.dat. A stage number with no file falls into the Catch and gets a
                ' generated map.
                Using rs As New StreamReader(AppPath() & "Data\Map" & MAPNUMS & ".dat")
                    ' LastMX converts from the first line's text. A non-numeric line throws and
                    ' goes to the Catch, just as a missing file does.
                    LastMX = rs.ReadLine
                    ' Map is indexed from 1 on both axes. Row 0 and column 0 are never written,
                    ' which is why each cell is stored at MAPY + 1.
                    ReDim Map(24, LastMX)
                    For MAPX As Integer = 1 To 24
                        ' A file with fewer than 24 row lines makes ReadLine return Nothing. The
                        ' Split then throws, as does a cell that cannot convert, and the Catch
                        ' builds a random map instead.
                        Dim str() As String = rs.ReadLine.Split(".")
                        For MAPY As Integer = 0 To UBound(str)
                            ' Cells beyond LastMX are skipped, so a row longer than the stated
                            ' width is cut off rather than overflowing the array.
                            If MAPY + 1 > LastMX Then
                                Continue For
                            End If
                            ' Each cell text converts to Map's element type. For example, a row
                            ' "1.0.5" puts 1, 0 and 5 into columns 1 to 3, and the 0 spawns
                            ' nothing.
                            Map(MAPX, MAPY + 1) = str(MAPY)
                        Next
                    Next
                End Using
            Catch ex As Exception
                ' After this message, the stage continues on the generated map below.
                MsgBox("マップを読み込めなかったのでプログラムを終了します。" & vbCrLf & "なので適当なマップを生成します。")
                ' The fallback map has 600 columns, each cell a random value from 1 to 42.
                LastMX = 600
                ReDim Map(24, LastMX)
                Dim Number As Long
                For MAPX As Integer = 1 To 24
                    For MAPY As Long = 0 To LastMX
' Each cell is rolled and stored, and a roll of 42, 32, 28, 23, 18, 14, 13 or 11 jumps back here
' to roll the same cell again. Those values therefore never remain in a generated map.
reck:
                        ' Int(Rnd() * 42) + 1 gives 1 to 42, the same range the spawner passes to
                        ' SelectEnemy.
                        Number = Int(Rnd() * 42) + 1
                        ' Chained comparison reads as (MAPY + 1 > LastMX) = False. The last pass,
                        ' MAPY = 600, still rolls but writes nothing.
                        If MAPY + 1 > LastMX = False Then
                            Map(MAPX, MAPY + 1) = Number
                        End If
                        If Number = 42 Or Number = 32 Or Number = 28 Or Number = 23 Or Number = 18 Or Number = 14 Or Number = 13 Or Number = 11 Then
                            GoTo reck
                        End If
                    Next
                Next
            End Try
            For Hrx As Integer = 1 To Hr
                ' -100 is past the -10 edge test for shots.
                Bx(Hrx) = -100
                By(Hrx) = -100
            Next
            ' Ps is the margin kept from the right and bottom edges by the movement checks
            ' of the frame loop. For example, Px can only step right while below 608.
            Ps = 32
            ' Drawing goes to the back buffer, and each ScreenFlip shows it, so a frame is seen
            ' only once it is complete.
            DX.SetDrawScreen(DX.DX_SCREEN_BACK)
            ' DX Library applies this colour key to images loaded after the call, so images loaded
            ' from here on treat pure green as transparent rather than the black set before the stage loop.
            DX.SetTransColor(0, 255, 0)

            ' A fresh stage starts Px at -50. StartFlag then slides it in while StopFlag
            ' locks movement and firing.
            If SaveOn = False Then
                Py = 210
                Px = -50
                MX = 0
                StartFlag = True
                StopFlag = True
            End If
            ' SaveOn is used once and then cleared. The next stage therefore starts from the usual
            ' -50 position even in a resumed run.
            SaveOn = False
            ' The stage name is drawn for 200 frames.
            CourseSl = 200
            ' Scroll True restarts column spawning, which a boss on the previous stage may have
            ' left off.
            Scroll = True
            UpUp = 0
            ' MapNum counts frames between columns. It climbs from 0 to 15 in 15 frames and a
            ' column spawns on the next one, so one column arrives every 16 frames. A 600-column
            ' map takes 9600 frames.
            MapNum = 0
            E18Sco = -1000

            DX.ClearDrawScreen()
            ' This text is cleared by the first frame's ClearDrawScreen almost at once.
            DX.DrawString(0, 0, "LET'SGO!", DX.GetColor(255, 255, 255))
            DX.ScreenFlip()
            ' Each stage goes back to a black background. This undoes the fade of the 42 cleanup
            ' and the random colours of stage 11 and later, while KuzuB itself stays where the
            ' fade left it.
            DX.SetBackgroundColor(0, 0, 0)

            Do Until False
                ' Chained comparison reads as (MAPNUMS < 11) = False. From stage 11 on, colours
                ' and the background are re-randomized every frame.
                If MAPNUMS < 11 = False Then
                    HPUPcolor = DX.GetColor(Rnd() * 255, Rnd() * 255, Rnd() * 255)
                    EnemyColor = DX.GetColor(Rnd() * 255, Rnd() * 255, Rnd() * 255)
                    EnemyBallColor = DX.GetColor(Rnd() * 255, Rnd() * 255, Rnd() * 255)
                    DX.SetBackgroundColor(Rnd() * 50, Rnd() * 50, Rnd() * 50)
                End If
                ' FPS counts passes of this loop. The background task started in Main copies it to
                ' FPSNum and resets it once a second.
                FPS += 1
                ' One line per frame, "Px,Py,BallPattern,ReplayBall", is appended while neither
                ' the intro (StartFlag) nor the outro (EndFlag) is running. Playback reads
                ' under the same condition, so line n of the body matches frame n of the run. The
                ' file is reopened in append mode every frame.
                If ReplayON And EndFlag = False And StartFlag = False Then
                    Using ws As New StreamWriter(AppPath() & "Data\" & ReplayFile, True)

                        ' Px, Py, BallPattern and ReplayBall still hold what the previous frame's
                        ' movement and fire code left, because this write comes first in the
                        ' frame. Playback applies each line at the same point, before movement and
                        ' firing, so recording and playback use the same order.
                        ws.WriteLine(Px & "," & Py & "," & BallPattern & "," & ReplayBall)

                    End Using

                End If
                ' The replay file is reopened on every frame, and ReNum-1 lines are skipped from
                ' the start before one line is read. ReNum is therefore a 1-based line position,
                ' and each frame re-reads everything before it.
                If RePlayPlay And EndFlag = False And StartFlag = False Then
                    ReNum += 1
                    Using rs As New StreamReader(AppPath() & "Data\" & ReplayFile)
                        For Reinit As Integer = 1 To ReNum - 1
                            rs.ReadLine()
                        Next
                        ' ReadLine returns Nothing once every line has been used, which selects
                        ' the end-of-replay branch below.
                        ReStr = rs.ReadLine()
                        ' "MAPNUM=n" sets MAPNUMS directly. "MAPRELOAD" ends the stage loop,
                        ' and the outer loop then adds one to MAPNUMS. After either line,
                        ' RePlayLoad still holds the previous frame's fields, and the lines below apply
                        ' them again.
                        If Left(ReStr, 7) = "MAPNUM=" Then
                            MAPNUMS = Right(ReStr, Len(ReStr) - 7)
                        ElseIf ReStr = "MAPRELOAD" Then
                            MapReload = True
                        ElseIf ReStr = Nothing = False Then
                            RePlayLoad = ReStr.Split(",")
                        Else
                            ' End of replay: a 2 s pause, a message, a wait for Enter, then a full
                            ' restart through the start label.
                            Thread.Sleep(2000)
                            DX.ClearDrawScreen()
                            DX.DrawString(0, 0, "リプレイが終了しました。" & vbCrLf & "<-エンターキーで終了->", DX.GetColor(255, 255, 255))
                            DX.ScreenFlip()
                            Do Until DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1
                                If DX.ProcessMessage() = -1 Then
                                    DX.DxLib_End()
                                    End
                                End If
                            Loop

                            Thread.Sleep(500)
                            ' The restart reloads setting.dat, so if RePlayPlay is still set
                            ' there, playback begins again after the title.
                            GoTo start
                        End If
                    End Using
                    ' Per-frame fields are Px, Py, BallPattern and the fire flag, in that order.
                    ' This differs from the header read before the stage loop, which lists Py before Px.
                    Px = RePlayLoad(0)
                    Py = RePlayLoad(1)
                    BallPattern = RePlayLoad(2)
                    RePlayPlayBall = RePlayLoad(3)
                    ' These three value pairs must match the tables where a key changes the pattern. BallOuch is
                    ' the Eb taken per hit. BallSleep is loaded into Bs on each shot as the
                    ' frames between shots.
                    Select Case BallPattern
                        Case 0
                            BallOuch = 3
                            BallSleep = 12
                        Case 1
                            BallOuch = 1
                            BallSleep = 4
                        Case 2
                            BallOuch = 12
                            BallSleep = 48
                    End Select
                    ' A recorded pattern change clears live B slots, as a key change does.
                    ' Playback then leaves the same shots alive as the recorded run did.
                    If RePlayPlayBallPatternBuffer <> BallPattern Then
                        For Hrx As Integer = 1 To Hr
                            If B(Hrx) Then
                                B(Hrx) = False
                                Bx(Hrx) = -8327
                                By(Hrx) = -8327
                            End If
                        Next
                    End If
                    ' The buffer is updated on every playback frame, so shots are cleared only
                    ' when two consecutive lines differ in pattern.
                    RePlayPlayBallPatternBuffer = BallPattern
                End If
                ' Each filled cell of column MX takes the first free slot and enters at x 639. An
                ' empty cell (0) exits without taking a slot, and a cell that finds no free
                ' slot is dropped.
                If MapNum >= 15 And Scroll = True And EndFlag = False Then
                    ' MX is raised before the column is read. Column 1 therefore spawns first, and
                    ' MX always names the last column spawned, which the outro test and the
                    ' progress bar both use.
                    MX += 1
                    ' All 24 rows of the column are scanned from top to bottom. Each filled cell
                    ' takes the lowest free enemy slot, so a busy screen fills low slots first.
                    For MAPX As Integer = 1 To 24
                        For MAPY As Integer = 1 To Hr
                            If Map(MAPX, MX) = 0 Then
                                Exit For
                            End If
                            If Enemy(MAPY) = False Then
                                Enemy(MAPY) = True
                                Ex(MAPY) = 639
                                Ey(MAPY) = (MAPX * 20) - 20
                                ' Depending on the cell value, SelectEnemy may move the new enemy,
                                ' change other slots, fire bullets or switch itself off at once.
                                Call SelectEnemy(MAPY, Map(MAPX, MX))
                                Exit For
                            End If
                        Next
                    Next
                    MapNum = 0
                Else
                    MapNum += 1
                End If

                ' While Scroll is off, MapNum is kept at a random value up to 62892. Once Scroll
                ' returns, the first column almost always spawns on the very next frame, rather
                ' than after 16.
                If Scroll = False Then
                    MapNum = Int(Rnd() * 62893)
                End If

                ' Reaching the last column starts the outro. EndFlag blocks further spawning,
                ' and StopFlag locks movement and firing.
                If MX = LastMX And EndFlag = False Then
                    DX.ClearDrawScreen()
                    StopFlag = True
                    EndFlag = True
                    UpUp = 0
                End If
                ' Px moves by UpUp/2 - 5 each frame. It first backs off left, stops at UpUp 10 and
                ' then speeds up to the right. For example, UpUp 1 gives -4.5 and UpUp 20 gives
                ' +5. The stage ends once Px passes 650.
                If EndFlag = True Then
                    UpUp += 1
                    Px = Px + (UpUp / 2) - 5
                    ' Up to three conversions a frame, each taking 100 Score for 1 HP. Score - 100
                    ' > 0 needs Score above 100, so exactly 100 is never spent.
                    For HP2 As Integer = 1 To 3
                        If Score - 100 > 0 And HP < 100 Then
                            Score = Score - 100
                            HP = HP + 1
                        End If
                    Next

                    If Px > 650 Then
                        EndFlag = False
                        StopFlag = False
                        ' Leaving the frame loop returns to the stage loop, which raises MAPNUMS,
                        ' changes the BGM if needed and loads the next map.
                        Exit Do
                    End If
                End If

                If StartFlag = True Then
                    Px = Px + 2
                    ' Starting at -50 and moving 2 px a frame, Px is 50 after 50 frames, which is
                    ' not yet past 50. It reaches 52 on frame 51, and movement and firing are
                    ' handed back.
                    If Px > 50 Then
                        StartFlag = False
                        StopFlag = False
                    End If
                End If
                ' After a boss cleanup, one conversion runs per frame until HP is 100 or Score is
                ' too low. Then HpFlag clears itself.
                If HpFlag = True Then
                    If Score - 100 > 0 And HP < 100 Then
                        Score = Score - 100
                        HP = HP + 1
                    Else
                        HpFlag = False
                    End If
                End If
                ' E11Sco runs as a small state machine. -1000 means idle, and a defeat by a shot
                ' sets it to 100. Each frame subtracts one, and on reaching 0 it is parked at
                ' -300. On the next frame the Else branch sees a value other than -1000 and runs
                ' the cleanup exactly once. A defeat therefore shows 100 frames of the knocked-out
                ' graphic, and the cleanup follows on the frame after.
                If E11Sco > 0 Then
                    E11Sco -= 1
                    If E11Sco = 0 Then
                        E11Sco = -300
                    End If
                    For Hrx As Integer = 1 To Hr
                        If EnemyNum(Hrx) = 11 Then
                            ' The knocked-out text replaces Eg on every frame of the countdown,
                            ' not just once.
                            Eg(Hrx) = "           ∧__∧" & vbCrLf & "  ﾌﾟｼｭｩ.. (×_ ×)-┐" & vbCrLf & "   __＿＿┏○┓  ＼┤" & vbCrLf & "  (∴)))三((┏┓つ◇" & vbCrLf & "    ￣￣￣厂≡≡≡-┘"
                            ' This cancels the Ey += Esy applied later in the frame, so the boss
                            ' holds its height. With Es 0 it drifts right 3 px a frame, 300 px
                            ' over the 100-frame countdown.
                            Ey(Hrx) = Ey(Hrx) + -Esy(Hrx)
                            Ex(Hrx) += 3
                        End If
                    Next
                Else
                    ' Cleanup frees only the slots holding EnemyNum 11, so other enemies on screen
                    ' survive. Scroll restarts the map advance. HpFlag starts the
                    ' score-to-HP conversion.
                    If E11Sco <> -1000 Then
                        E11Sco = -1000
                        Scroll = True
                        For Hrx As Integer = 1 To Hr
                            If EnemyNum(Hrx) = 11 Then
                                Ex(Hrx) = 0
                                Ey(Hrx) = 0
                                Enemy(Hrx) = False
                                EnemyNum(Hrx) = 0
                            End If
                        Next
                        BossFlag = False
                        HpFlag = True
                    End If
                End If
                ' Same countdown scheme as E11Sco. E18Sco is also put back to -1000 at
                ' every stage start.
                If E18Sco > 0 Then
                    E18Sco -= 1
                    If E18Sco = 0 Then
                        E18Sco = -300
                    End If
                    For Hrx As Integer = 1 To Hr
                        If EnemyNum(Hrx) = 18 Then
                            Eg(Hrx) = "　　 ∩＿＿＿∩" & vbCrLf & "　　 |ノ　　　　ヽ" & vbCrLf & "　　/　　×　　× |　クマァ..." & vbCrLf &
                            "　 |　　　( _●_)　ミ" & vbCrLf & "　彡､　　　 |Ｕ|　 ､｀＼" & vbCrLf &
                            "/　＿＿　   |__| /´>　 )" & vbCrLf & "(＿＿＿）　　　 /　(_／" & vbCrLf &
                            "　|　　　　　　/" & vbCrLf & "　|　　／ ＼　＼" & vbCrLf & "　|　/　　　)　 )" & vbCrLf &
                            "　∪　　　 （　 ＼" & vbCrLf & "　　　　　　 ＼＿) "
                            ' Subtracting -Esy adds Esy, and the general move adds it again. The
                            ' boss therefore falls at twice its speed, 6 px a frame for Esy 3,
                            ' while still bouncing at the edges. With Es 0, it also slides left 5
                            ' px a frame.
                            Ey(Hrx) = Ey(Hrx) - -Esy(Hrx)
                            Ex(Hrx) = Ex(Hrx) - 5
                        End If
                    Next
                Else
                    ' Every slot is freed here, not just the EnemyNum 18 ones. Each gets EnemyNum
                    ' -48572, which no test in this loop compares against, so nothing left behind
                    ' matches a special or boss number. E18Bo is cleared as well, which restores
                    ' the rightward shots and sprite that E18Bo chooses.
                    If E18Sco <> -1000 Then
                        E18Sco = -1000
                        Scroll = True
                        For Hrx As Integer = 1 To Hr
                            Ex(Hrx) = -12345
                            Ey(Hrx) = -8563
                            Enemy(Hrx) = False
                            EnemyNum(Hrx) = -48572
                        Next
                        BossFlag = False
                        HpFlag = True
                        E18Bo = False
                        BomFlag = False
                    End If
                End If
                ' Same countdown scheme; a defeat in its own shot box starts it.
                If E23Sco > 0 Then
                    E23Sco -= 1
                    If E23Sco = 0 Then
                        E23Sco = -300
                    End If
                    For Hrx As Integer = 1 To Hr
                        If EnemyNum(Hrx) = 23 Then
                            Eg(Hrx) = "　　　　∧ ∧＿" & vbCrLf & "　 　／(×一×*)／＼" & vbCrLf & "  ／|￣￣∪∪|＼／" & vbCrLf & "　  |　 　 　|／" & vbCrLf & "　 　￣￣￣￣"
                            ' As in the 18 countdown, the vertical speed is doubled. With Es 0, Ex
                            ' grows by 3 a frame, so the boss drifts right.
                            Ey(Hrx) = Ey(Hrx) - -Esy(Hrx)
                            Ex(Hrx) = Ex(Hrx) + 3
                        End If
                    Next
                Else
                    ' Clears all slots the same way as the 18 cleanup, but leaves E18Bo and
                    ' BomFlag as they are.
                    If E23Sco <> -1000 Then
                        E23Sco = -1000
                        Scroll = True
                        For Hrx As Integer = 1 To Hr
                            Ex(Hrx) = -12345
                            Ey(Hrx) = -8563
                            Enemy(Hrx) = False
                            EnemyNum(Hrx) = -48572
                        Next
                        BossFlag = False
                        HpFlag = True
                    End If
                End If
                ' Unlike the other bosses, this countdown is started when Eb runs out
                ' through the once-a-second drain of pattern 10, and not by a shot.
                If E28Sco > 0 Then
                    E28Sco -= 1
                    If E28Sco = 0 Then
                        E28Sco = -300
                    End If
                    For Hrx As Integer = 1 To Hr
                        If EnemyNum(Hrx) = 28 Then
                            Eg(Hrx) = "　  (⌒⌒)" & vbCrLf & "     !i!i ﾄﾞｶｰﾝ" & vbCrLf & "　  ﾉ～～＼" & vbCrLf & "　／`･ω･´＼ｼｬｷｰﾝ" & vbCrLf & " /　　　　　 ＼"
                            ' Ex gains 10 here and loses Es in the general move. The boss
                            ' therefore moves right 7 px a frame while Es is 3, or 13 px while Es
                            ' is -3.
                            Ex(Hrx) = Ex(Hrx) + 10
                        End If
                    Next
                Else
                    If E28Sco <> -1000 Then
                        E28Sco = -1000
                        Scroll = True
                        ' The score test has to come before EnemyNum is overwritten in the
                        ' same pass. Otherwise no slot would still read 28 and the EScore would be
                        ' lost.
                        For Hrx As Integer = 1 To Hr
                            If EnemyNum(Hrx) = 28 Then
                                Score = Score + EScore(Hrx)
                            End If
                            Ex(Hrx) = -12345
                            Ey(Hrx) = -8563
                            Enemy(Hrx) = False
                            EnemyNum(Hrx) = -48572
                        Next
                        BossFlag = False
                        HpFlag = True
                    End If
                End If
                ' Same countdown scheme; a defeat in its own shot box starts it.
                If E32Sco > 0 Then
                    E32Sco -= 1
                    If E32Sco = 0 Then
                        E32Sco = -300
                    End If
                    For Hrx As Integer = 1 To Hr
                        If EnemyNum(Hrx) = 32 Then
                            Eg(Hrx) = "　　　　／⌒ヽ 　　　 三" & vbCrLf & "⊂二二ニ( ^ω^）二⊃  = " & vbCrLf &
                                           "   　 　|　   /  " & vbCrLf & "　 　 （　ヽノ ﾌﾞｲｰﾝ" & vbCrLf & "　　　 ﾉ>ノ  =" & vbCrLf & "　　　レﾚ   三"
                            ' Es is 0, so the boss drifts left 1 px a frame during its countdown.
                            Ex(Hrx) = Ex(Hrx) - 1
                        End If
                    Next
                Else
                    If E32Sco <> -1000 Then
                        E32Sco = -1000
                        Scroll = True
                        For Hrx As Integer = 1 To Hr
                            ' The EScore of the 32 slots is added before EnemyNum is overwritten,
                            ' as in the 28 cleanup.
                            If EnemyNum(Hrx) = 32 Then
                                Score = Score + EScore(Hrx)
                            End If
                            Ex(Hrx) = -12345
                            Ey(Hrx) = -8563
                            Enemy(Hrx) = False
                            EnemyNum(Hrx) = -48572
                        Next
                        BossFlag = False
                        HpFlag = True
                        E18Bo = False
                    End If
                End If
                ' KuzuSco starts at 500, so the first value these tests see is 499.
                ' Within each 100-frame block, Aka is swapped through four images. For example,
                ' 490 loads 18.png, 470 loads 8.png, 450 loads 19.png and 425 loads 17.png. At 10
                ' the EnemyNum 42 slots are switched off.
                If KuzuSco > 0 Then
                    KuzuSco -= 1
                    If KuzuSco = 0 Then
                        KuzuSco = -300
                    End If
                    If KuzuSco = 490 Or KuzuSco = 400 Or KuzuSco = 300 Or KuzuSco = 200 Or KuzuSco = 100 Then
                        DX.DeleteGraph(Aka)
                        Aka = DX.LoadGraph("Aka\18.png")
                    End If
                    If KuzuSco = 470 Or KuzuSco = 375 Or KuzuSco = 275 Or KuzuSco = 175 Or KuzuSco = 75 Then
                        DX.DeleteGraph(Aka)
                        Aka = DX.LoadGraph("Aka\8.png")
                    End If
                    If KuzuSco = 450 Or KuzuSco = 350 Or KuzuSco = 250 Or KuzuSco = 150 Or KuzuSco = 50 Then
                        DX.DeleteGraph(Aka)
                        Aka = DX.LoadGraph("Aka\19.png")
                    End If
                    If KuzuSco = 425 Or KuzuSco = 325 Or KuzuSco = 225 Or KuzuSco = 125 Or KuzuSco = 25 Then
                        DX.DeleteGraph(Aka)
                        Aka = DX.LoadGraph("Aka\17.png")
                    End If
                    If KuzuSco = 10 Then
                        For Hrx As Integer = 1 To Hr
                            If EnemyNum(Hrx) = 42 Then
                                ' Switching off the 42 slots at 10 stops their drawing, hit tests
                                ' and attacks 10 frames before the fade begins.
                                Enemy(Hrx) = False
                            End If
                        Next
                    End If
                Else
                    ' After -300 is reached, the cleanup waits for a fade. KuzuB lifts the
                    ' background gray by one level a frame until it reaches 255. KuzuB is set to 0
                    ' only at start. A fade starting from 0 therefore takes 255 frames, and a later
                    ' one that finds KuzuB already at 255 cleans up at once.
                    If KuzuSco <> -1000 Then
                        If KuzuB = 255 Then
                            KuzuSco = -1000
                            Scroll = True
                            For Hrx As Integer = 1 To Hr
                                If EnemyNum(Hrx) = 42 Then
                                    Score = Score + EScore(Hrx)
                                End If
                                Ex(Hrx) = -12345
                                Ey(Hrx) = -8563
                                Enemy(Hrx) = False
                                EActiveBall(Hrx) = False
                                EnemyNum(Hrx) = -48572
                            Next
                            BossFlag = False
                            HpFlag = True
                        Else
                            KuzuB += 1
                            ' The fade raises all three channels together, from the current gray
                            ' toward white. The ClearDrawScreen below paints the screen in this
                            ' colour each frame.
                            DX.SetBackgroundColor(KuzuB, KuzuB, KuzuB)
                        End If
                    End If
                End If


                DX.ClearDrawScreen()
                ' CourseSl counts down once a frame, so the stage name shows for the first 200
                ' frames of each stage.
                If CourseSl > 0 Then
                    CourseSl -= 1
                    Select Case MAPNUMS
                        Case 1
                            DX.DrawString(0, 50, "Stage1", DX.GetColor(255, 255, 255))
                        Case 2
                            DX.DrawString(0, 50, "Stage2", DX.GetColor(255, 255, 255))
                        Case 3
                            DX.DrawString(0, 50, "Stage3", DX.GetColor(255, 255, 255))
                        Case 4
                            DX.DrawString(0, 50, "Stage4", DX.GetColor(255, 255, 255))
                        Case 5
                            DX.DrawString(0, 50, "Stage5", DX.GetColor(255, 255, 255))
                        Case 6
                            DX.DrawString(0, 50, "Stage6", DX.GetColor(255, 255, 255))
                        Case 7
                            DX.DrawString(0, 50, "Stage7", DX.GetColor(255, 255, 255))
                        Case 8
                            DX.DrawString(0, 50, "LastStage", DX.GetColor(255, 255, 255))
                        Case 10
                            DX.DrawString(0, 50, "DANMANIUM Stage", DX.GetColor(255, 255, 255))
                        ' Stage 9 and anything from 11 up show "NOT FOUND Stage" in a new random
                        ' colour every frame.
                        Case Else
                            DX.DrawString(0, 50, "NOT FOUND Stage", DX.GetColor(Rnd() * 255, Rnd() * 255, Rnd() * 255))
                    End Select
                End If
                ' Hrx indexes B, HPup, Enemy and EBall slots at once. Each array is used
                ' independently, and they only share the same range 1 to Hr.
                For Hrx As Integer = 1 To Hr
                    If B(Hrx) Then
                        If E18Bo Then
                            Select Case BallPattern
                                Case 0
                                    ' The colour shows the pattern: red for 0, green for 1 with a
                                    ' shade that follows BallSpeedHeat, and blue for 2. The glyph
                                    ' order flips with E18Bo, so the shot faces the way it
                                    ' travels.
                                    DX.DrawString(Bx(Hrx), By(Hrx), "旦=._", DX.GetColor(200, 80, 80))
                                Case 1
                                    ' The green channel is BallSpeedHeat*2, so a negative heat
                                    ' value is not drawn.
                                    If BallSpeedHeat * 2 >= 0 Then
                                        DX.DrawString(Bx(Hrx), By(Hrx), "旦=._", DX.GetColor(80, BallSpeedHeat * 2, 80))
                                    End If
                                Case 2
                                    DX.DrawString(Bx(Hrx), By(Hrx), "旦=._", DX.GetColor(80, 80, 200))
                            End Select
                        Else
                            Select Case BallPattern
                                Case 0
                                    DX.DrawString(Bx(Hrx), By(Hrx), "_.=旦", DX.GetColor(200, 80, 80))
                                Case 1
                                    If BallSpeedHeat * 2 >= 0 Then
                                        DX.DrawString(Bx(Hrx), By(Hrx), "_.=旦", DX.GetColor(80, BallSpeedHeat * 2, 80))
                                    End If
                                Case 2
                                    DX.DrawString(Bx(Hrx), By(Hrx), "_.=旦", DX.GetColor(80, 80, 200))
                            End Select
                        End If
                        Qu(Bx(Hrx) - 10, By(Hrx) - 10, Bx(Hrx) + 50, By(Hrx) + 20)
                        ' Outside Happi mode, B slots move 7 px a frame: right normally, left
                        ' while E18Bo is set.
                        If Happi = False Then
                            If E18Bo Then
                                Bx(Hrx) -= 7
                            Else
                                Bx(Hrx) += 7
                            End If
                        Else
                            ' Bhappi holds the target slot of a Happi shot. BhappiBo False means
                            ' an Enemy slot and True means an EBall slot. When the target is gone,
                            ' up to 5000 random picks look for a live enemy other than EnemyNum
                            ' 20, then up to 5000 for a live EBall. If both fail the shot is
                            ' dropped. Picks fall in 1 to Hr-1, never Hr.
                            If Enemy(Bhappi(Hrx)) = False And BhappiBo(Hrx) = False Then
                                HappiBo = False
                                For HappiIR As Integer = 1 To 5000

                                    HappiNum = Int(Rnd() * (Hr - 1)) + 1
                                    If EnemyNum(HappiNum) <> 20 And Enemy(HappiNum) Then
                                        Bhappi(Hrx) = HappiNum
                                        BhappiBo(Hrx) = False
                                        HappiBo = True
                                        Exit For
                                    End If
                                Next
                                If HappiBo = False Then
                                    For HappiIR As Integer = 1 To 5000
                                        HappiNum = Int(Rnd() * (Hr - 1)) + 1
                                        If EBall(HappiNum) Then
                                            Bhappi(Hrx) = HappiNum
                                            BhappiBo(Hrx) = True
                                            HappiBo = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                If HappiBo = False Then
                                    B(Hrx) = False
                                End If
                            End If
                            If B(Bhappi(Hrx)) = False And BhappiBo(Hrx) Then
                                HappiBo = False
                                For HappiIR As Integer = 1 To 5000
                                    HappiNum = Int(Rnd() * (Hr - 1)) + 1
                                    If EnemyNum(HappiNum) <> 20 And Enemy(HappiNum) Then
                                        Bhappi(Hrx) = HappiNum
                                        BhappiBo(Hrx) = False
                                        HappiBo = True
                                        Exit For
                                    End If
                                Next
                                If HappiBo = False Then
                                    For HappiIR As Integer = 1 To 5000
                                        HappiNum = Int(Rnd() * (Hr - 1)) + 1
                                        If EBall(HappiNum) Then
                                            Bhappi(Hrx) = HappiNum
                                            BhappiBo(Hrx) = True
                                            HappiBo = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                If HappiBo = False Then
                                    B(Hrx) = False
                                End If
                            End If
                            If BhappiBo(Hrx) = False Then
                                ' Both step sizes come from the offset between Px,Py and the
                                ' target, not from the shot's own position. Every shot aimed at
                                ' one target therefore moves with the same velocity.
                                HappiBufX = (Px - Ex(Bhappi(Hrx))) / 40
                                HappiBufY = (Py - Ey(Bhappi(Hrx))) / 40
                            Else
                                HappiBufX = (Px - Ebx(Bhappi(Hrx))) / 40
                                HappiBufY = (Py - Eby(Bhappi(Hrx))) / 40
                            End If
                            ' A component below 1, which includes any negative one, triples both.
                            ' For example, Px 100 and a target at x 500 give -10, tripled to -30,
                            ' so Bx grows by 30 a frame.
                            If HappiBufX < 1 Or HappiBufY < 1 Then
                                HappiBufX = HappiBufX * 3
                                HappiBufY = HappiBufY * 3
                            End If
                            Bx(Hrx) -= HappiBufX
                            By(Hrx) -= HappiBufY

                        End If
                        ' Only the horizontal range frees a shot. Nothing assigned to a numeric
                        ' type stores 0.
                        If Bx(Hrx) >= 640 Or Bx(Hrx) <= -10 Then
                            B(Hrx) = False
                            Bx(Hrx) = Nothing
                            By(Hrx) = Nothing
                        End If
                    End If

                    ' HP items fall 1 px a frame and vanish at y 480. Pickup needs Px within 120
                    ' left to 20 right of HPupX and Py within 10 above to 20 below HPupY. Each
                    ' pickup adds 1 HP, capped at 100.
                    If HPup(Hrx) Then
                        ' HP items are drawn in HPUPcolor, which changes at random each frame from
                        ' stage 11.
                        DX.DrawString(HPupX(Hrx), HPupY(Hrx), "HP", HPUPcolor)
                        HPupY(Hrx) += 1
                        If HPupY(Hrx) >= 480 Then
                            HPup(Hrx) = False
                        End If
                        If HPupX(Hrx) - 120 <= Px And HPupX(Hrx) + 20 >= Px And HPupY(Hrx) - 10 <= Py And HPupY(Hrx) + 20 >= Py Then
                            HPup(Hrx) = False
                            ' The item is used up on pickup even at 100 HP, when no HP is added.
                            If HP + 1 <= 100 Then
                                HP = HP + 1
                            End If
                        End If
                    End If

                    If Enemy(Hrx) Then
                        ' The numbers 11, 18, 23, 28, 32 and 42 are drawn in blue. 42 uses Aka
                        ' instead unless LoadGraph returned -1. They also get a 60 px tall box and
                        ' the Eb bar at the top right.
                        If EnemyNum(Hrx) = 11 Or EnemyNum(Hrx) = 18 Or EnemyNum(Hrx) = 23 Or EnemyNum(Hrx) = 28 Or EnemyNum(Hrx) = 32 Or EnemyNum(Hrx) = 42 Then
                            If EnemyNum(Hrx) = 42 And Aka <> -1 Then
                                DX.DrawGraph(Ex(Hrx), Ey(Hrx), Aka, DX.TRUE)
                            Else
                                DX.DrawString(Ex(Hrx), Ey(Hrx), Eg(Hrx), DX.GetColor(0, 0, 255))
                            End If
                            Qu(Ex(Hrx) - 10, Ey(Hrx) - 10, Ex(Hrx) + Eh(Hrx), Ey(Hrx) + 60)
                            ' Bar width is 190*Eb/EbS, and the colour whitens as Eb grows. For
                            ' example, EbS 400 and Eb 200 give a bar from 450 to 545 in colour
                            ' (127, 127, 255).
                            DX.DrawQuadrangle(450, 5, ((190 / EbS) * Eb(Hrx)) + 450, 5, ((190 / EbS) * Eb(Hrx)) + 450, 20, 450, 20, DX.GetColor((255 / EbS) * Eb(Hrx), (255 / EbS) * Eb(Hrx), 255), DX.TRUE)
                        Else
                            ' Every other enemy is drawn as its Eg text in EnemyColor, which turns
                            ' random from stage 11.
                            DX.DrawString(Ex(Hrx), Ey(Hrx), Eg(Hrx), EnemyColor)
                            Qu(Ex(Hrx) - 10, Ey(Hrx) - 10, Ex(Hrx) + Eh(Hrx), Ey(Hrx) + 20)
                        End If

                        ' The bomb kind is picked by comparing Eg with the exact text set by
                        ' the spawning code. Changing either string breaks the match.
                        If EBom(Hrx) Then
                            ' EBomCoundDown falls by one each frame, so a bomb bursts after the
                            ' number of frames it was given: 50 for case 17 and the pattern-6
                            ' bombs, and 100 for case 24 and phase-3 attack 1 of number 42.
                            EBomCoundDown(Hrx) -= 1
                            If EBomCoundDown(Hrx) <= 0 Then
                                If Eg(Hrx) = "└(゜ω。)┐" Then
                                    ' Bursts up to 10 EBall with speeds from -5 to 4 on each axis,
                                    ' where 0 becomes 10 so none sits still. It then speeds up
                                    ' every live enemy: Es += 2*Es + 2 makes Es three times itself
                                    ' plus 2. For example, 5 becomes 17 and -5 becomes -13.
                                    For BM1 As Integer = 1 To 10
                                        For BM2 As Integer = 1 To Hr
                                            If EBall(BM2) = False Then
                                                EBall(BM2) = True
                                                ' Burst bullets start at the bomb's own position and
                                                ' take the lowest free bullet slots.
                                                Ebx(BM2) = Ex(Hrx)
                                                Eby(BM2) = Ey(Hrx)
                                                Ebxx(BM2) = Int(Rnd() * 10) - 5
                                                If Ebxx(BM2) = Nothing Then
                                                    Ebxx(BM2) = 10
                                                End If
                                                Ebyy(BM2) = Int(Rnd() * 10) - 5
                                                If Ebyy(BM2) = Nothing Then
                                                    Ebyy(BM2) = 10
                                                End If
                                                Est(BM2) = "!"
                                                Exit For
                                            End If
                                        Next
                                    Next
                                    For BM3 As Integer = 1 To Hr
                                        ' BomFlag is set by case 18 and cleared by its cleanup.
                                        ' While it is set, the burst still fires but no longer
                                        ' speeds up other enemies.
                                        If Enemy(BM3) = True And BomFlag = False Then
                                            Es(BM3) += ((Es(BM3) * 2) + 2)
                                        End If
                                    Next
                                    ' After its burst, the bomb slot is freed and parked far off
                                    ' screen.
                                    EBom(Hrx) = False
                                    Enemy(Hrx) = False
                                    Ex(Hrx) = -194
                                    Ey(Hrx) = -1985
                                End If
                                If Eg(Hrx) = "／^o^＼ﾌｯｼﾞｯｻｰﾝ" Then
                                    ' Bursts up to 30 EBall rising at 0 to 9 px a frame, with 0
                                    ' replaced by -3. The enemy stays alive with a new Eg, so the
                                    ' text test no longer matches it.
                                    For BM1 As Integer = 1 To 30
                                        For BM2 As Integer = 1 To Hr
                                            If EBall(BM2) = False Then
                                                EBall(BM2) = True
                                                Ebx(BM2) = Ex(Hrx)
                                                Eby(BM2) = Ey(Hrx)
                                                Ebxx(BM2) = Int(Rnd() * 5) - 2
                                                Ebyy(BM2) = -Int(Rnd() * 10)
                                                If Ebyy(BM2) = Nothing Then
                                                    Ebyy(BM2) = -3
                                                End If
                                                ' Each bullet picks one of three glyphs at random.
                                                Select Case Int(Rnd() * 3)
                                                    Case 0
                                                        Est(BM2) = "●"
                                                    Case 1
                                                        Est(BM2) = "○"
                                                    Case 2
                                                        Est(BM2) = "◎"
                                                End Select

                                                EBom(Hrx) = False
                                                Eg(Hrx) = "  (⌒⌒)" & vbCrLf & "   ii!i " & vbCrLf & "／`･ω･´＼"
                                                Enemy(Hrx) = True
                                                Exit For
                                            End If
                                        Next
                                    Next
                                End If
                            End If
                        End If
                        ' For each enemy slot Hrx, this inner pass visits every slot Hrxx, so one
                        ' frame makes on the order of Hr * Hr checks. Below, Hrxx is used as an
                        ' enemy slot, a shot slot and a bullet slot in different tests.
                        For Hrxx As Integer = 1 To Hr

                            ' When a 34 touches a 33, up to 49 EBall fan out in a 7 by 7 grid. X
                            ' speed is 1/1.5 to 7/1.5. Y speed is 1 to 7, downward above y 320 and
                            ' upward below it. Both enemies are then removed.
                            If EnemyNum(Hrxx) = 33 And EnemyNum(Hrx) = 34 Then
                                ' The 34 must be within 10 px left to 50 px right of the 33, and
                                ' within 10 px above to 20 px below it.
                                If Ex(Hrxx) - 10 <= Ex(Hrx) And Ex(Hrxx) + 50 >= Ex(Hrx) And Ey(Hrxx) - 10 <= Ey(Hrx) And Ey(Hrxx) + 20 >= Ey(Hrx) Then
                                    For BM1 As Integer = 1 To 7
                                        For BM2 As Integer = 1 To 7
                                            For BM3 As Integer = 1 To Hr
                                                If EBall(BM3) = False Then
                                                    EBall(BM3) = True
                                                    Ebx(BM3) = Ex(Hrx)
                                                    Eby(BM3) = Ey(Hrx)
                                                    ' BM1 / 1.5 gives x speeds from about 0.67 to 4.67,
                                                    ' all moving left.
                                                    Ebxx(BM3) = BM1 / 1.5
                                                    If Ey(Hrx) < 320 Then
                                                        Ebyy(BM3) = BM2
                                                    Else
                                                        Ebyy(BM3) = -BM2
                                                    End If
                                                    Est(BM3) = "ｳﾏ-↑"
                                                    Exit For
                                                End If
                                            Next
                                        Next
                                    Next
                                    ' Both enemies are freed and parked far to the left. Neither
                                    ' adds any score.
                                    Enemy(Hrx) = False
                                    Ex(Hrx) = -21839

                                    EActiveBall(Hrx) = False
                                    EBom(Hrx) = False
                                    Enemy(Hrxx) = False
                                    Ex(Hrxx) = -76327

                                    EActiveBall(Hrxx) = False
                                    EBom(Hrxx) = False
                                End If
                            End If
                            ' Numbers 28 and 30 skip every shot test below. 28 loses Eb only
                            ' through the drain of pattern 10, and 30 takes no shot damage at all.
                            If EnemyNum(Hrx) <> 28 And EnemyNum(Hrx) <> 30 Then
                                ' The numbers 11, 18, 23, 32 and 42 take no damage here. They are
                                ' handled only by their larger boxes below, which start their
                                ' defeat sequences.
                                If Bx(Hrxx) - 10 <= Ex(Hrx) And Bx(Hrxx) + 20 >= Ex(Hrx) And By(Hrxx) - 10 <= Ey(Hrx) And By(Hrxx) + 20 >= Ey(Hrx) And EnemyNum(Hrx) <> 11 And EnemyNum(Hrx) <> 18 And EnemyNum(Hrx) <> 23 And EnemyNum(Hrx) <> 32 And EnemyNum(Hrx) <> 42 Then
                                    Qu2(Bx(Hrxx) - 10, By(Hrxx) - 10, Bx(Hrxx) + 20, By(Hrxx) + 20)

                                    ' A shot does not damage EnemyNum 99. It sets Es to -5, so
                                    ' it moves right, and it moves vertically away from Py at
                                    ' one fifth of the gap per frame. For example, Ey 200 and Py
                                    ' 100 give Esy 20, downward.
                                    If EnemyNum(Hrx) = 99 Then
                                        Esy(Hrx) = (-(Py - Ey(Hrx))) / 5
                                        Es(Hrx) = -5
                                    Else
                                        ' For example, pattern 0 with BallOuch 3 kills an Eb-3
                                        ' enemy in one hit, while pattern 1 with BallOuch 1 needs
                                        ' three.
                                        Eb(Hrx) -= BallOuch
                                    End If
                                    ' BallPattern 2 shots pierce. Every other pattern is removed
                                    ' on its first hit.
                                    If BallPattern <> 2 Then
                                        Bx(Hrxx) = -100
                                        By(Hrxx) = -100
                                        B(Hrxx) = False
                                    End If

                                    ' On a kill there is a 1 in 12 chance of an HP item at the
                                    ' enemy position. The item goes into the first free HPup slot,
                                    ' if any.
                                    If Eb(Hrx) <= Nothing Then
                                        If Int(Rnd() * 12) = Nothing Then
                                            For Hrxxx As Integer = 1 To Hr
                                                If HPup(Hrxxx) = False Then
                                                    HPup(Hrxxx) = True
                                                    HPupX(Hrxxx) = Ex(Hrx)
                                                    HPupY(Hrxxx) = Ey(Hrx)
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        ' The dead enemy is parked at 0,0 and freed. Its EnemyNum
                                        ' is left as it was.
                                        Ex(Hrx) = Nothing
                                        Ey(Hrx) = Nothing
                                        Enemy(Hrx) = False
                                        Score = Score + EScore(Hrx)
                                    End If
                                End If

                                ' Contact between 42 and any 99 turns NTR on for 400 frames and
                                ' removes every 99. Only while NTR is on does 42 take damage from
                                ' shots.
                                If EnemyNum(Hrx) = 42 And EnemyNum(Hrxx) = 99 Then
                                    ' This box reaches Eh right of the 42 and 240 px above it, the
                                    ' same reach as the 42 shot box below.
                                    If Ex(Hrxx) - 10 <= Ex(Hrx) + Eh(Hrx) And Ex(Hrxx) + 20 >= Ex(Hrx) And Ey(Hrxx) - 240 <= Ey(Hrx) And Ey(Hrxx) + 30 >= Ey(Hrx) Then
                                        ' Pattern 16 of the 42 counts NTRNum down by one a frame.
                                        ' NTR turns off when it reaches 0.
                                        NTR = True
                                        NTRNum = 400
                                        For Nu As Integer = 1 To Hr
                                            If EnemyNum(Nu) = 99 Then
                                                EnemyNum(Nu) = Nothing
                                                Enemy(Nu) = False
                                                Ex(Nu) = -9193
                                                Ey(Nu) = -183

                                                EActiveBall(Nu) = False
                                                Ebound(Nu) = False
                                                EBom(Nu) = False
                                            End If
                                        Next
                                    End If
                                End If

                                If EnemyNum(Hrx) = 11 Or EnemyNum(Hrx) = 18 Or EnemyNum(Hrx) = 23 Or EnemyNum(Hrx) = 32 Then
                                    ' These numbers get a box reaching 80 px above and 30 below
                                    ' the shot.
                                    If Bx(Hrxx) - 10 <= Ex(Hrx) + Eh(Hrx) And Bx(Hrxx) + 20 >= Ex(Hrx) And By(Hrxx) - 80 <= Ey(Hrx) And By(Hrxx) + 30 >= Ey(Hrx) Then

                                        Qu2(Bx(Hrxx) - 10, By(Hrxx) - 80, Bx(Hrxx) + 20, By(Hrxx) + 30)
                                        ' A pattern 2 shot deals 1 per frame of overlap and is
                                        ' pushed 2 px further, so it keeps hitting while it passes
                                        ' through.
                                        If BallPattern <> 2 Then
                                            Eb(Hrx) -= BallOuch
                                        Else
                                            Eb(Hrx) -= 1
                                            Bx(Hrxx) += 2

                                        End If
                                        If BallPattern <> 2 Then
                                            ' 1192 lies past the 640 edge, so the shot slot is
                                            ' freed by the edge test.
                                            Bx(Hrxx) = 1192
                                            By(Hrxx) = 1192
                                            B(Hrxx) = False
                                        End If

                                        ' At Eb 0 or below the boss is not freed here. Its
                                        ' countdown starts instead, and the countdown block near
                                        ' the top of the frame loop removes it later.
                                        If Eb(Hrx) <= Nothing Then
                                            If EnemyNum(Hrx) = 11 Then
                                                E11Sco = 100
                                            End If
                                            If EnemyNum(Hrx) = 18 Then
                                                E18Sco = 100
                                            End If
                                            If EnemyNum(Hrx) = 23 Then
                                                E23Sco = 100
                                            End If
                                            If EnemyNum(Hrx) = 32 Then
                                                E32Sco = 100
                                            End If
                                            Score = Score + EScore(Hrx)
                                        End If
                                    End If
                                End If
                                If EnemyNum(Hrx) = 42 Then
                                    ' Number 42 gets a box reaching 240 px above the shot.
                                    If Bx(Hrxx) - 10 <= Ex(Hrx) + Eh(Hrx) And Bx(Hrxx) + 20 >= Ex(Hrx) And By(Hrxx) - 240 <= Ey(Hrx) And By(Hrxx) + 30 >= Ey(Hrx) Then

                                        Qu2(Bx(Hrxx) - 10, By(Hrxx) - 240, Bx(Hrxx) + 20, By(Hrxx) + 30)
                                        If NTR Then
                                            If BallPattern <> 2 Then
                                                Eb(Hrx) -= BallOuch
                                            Else
                                                Eb(Hrx) -= 1
                                                Bx(Hrxx) += 2

                                            End If
                                        End If
                                        If BallPattern <> 2 Then
                                            Bx(Hrxx) = 1192
                                            By(Hrxx) = 1192
                                            B(Hrxx) = False
                                        End If

                                        If Eb(Hrx) <= Nothing Then
                                            ' KuzuSco 500 starts the long 42 death sequence near
                                            ' the top of the frame loop: the image swaps, the
                                            ' switch-off at 10, and then the fade.
                                            KuzuSco = 500
                                            Score = Score + EScore(Hrx)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' Entrance moves: the listed numbers slide 1 px a frame toward their stop
                        ' column. They hold BossFlag True, which blocks firing, until they
                        ' arrive. Their fire patterns set BossFlag back to False.
                        If EnemyNum(Hrx) = 11 And Ex(Hrx) > 400 Then
                            ' From x 700 this takes 300 frames to reach 400. The -Esy here cancels
                            ' the general Ey += Esy, so the boss holds its height while it enters.
                            Ex(Hrx) -= 1
                            Ey(Hrx) += -Esy(Hrx)
                            BossFlag = True
                        End If
                        If EnemyNum(Hrx) = 18 And Ex(Hrx) < 0 Then
                            ' From x -199 the boss moves right 1 px a frame and reaches 0 after
                            ' 199 frames. The vertical step cancels the general move, as for 11.
                            Ex(Hrx) += 1
                            Ey(Hrx) -= Esy(Hrx)
                            BossFlag = True
                        End If
                        If EnemyNum(Hrx) = 23 And Ex(Hrx) > 500 Then
                            ' From x 700 this takes 200 frames to reach 500. The vertical step
                            ' again cancels the general move, so the boss holds its height.
                            Ex(Hrx) -= 1
                            Ey(Hrx) -= Esy(Hrx)
                            BossFlag = True
                        End If
                        If EnemyNum(Hrx) = 28 Then
                            If Ex(Hrx) > 500 And BossFlag = True Then
                                ' Ex gains 2 here, and the general move subtracts Es 3, so the net
                                ' step is 1 px left a frame. From x 700 the boss reaches 500 after
                                ' 200 frames, and then BossFlag is cleared and the bounce takes
                                ' over.
                                Ex(Hrx) += 2
                            Else
                                BossFlag = False
                            End If
                        End If
                        If EnemyNum(Hrx) = 32 Then
                            If Ex(Hrx) < 0 And BossFlag = True Then
                                ' From x -199 this takes 199 frames to reach 0. Es is 0, so
                                ' nothing else moves the boss sideways.
                                Ex(Hrx) += 1
                            Else
                                BossFlag = False
                            End If
                        End If
                        If EnemyNum(Hrx) = 42 Then
                            If Ex(Hrx) > 500 And BossFlag = True Then
                                ' Spawned by the map at x 639, the boss reaches 500 after 139
                                ' frames. Es is 0, so this step alone moves it.
                                Ex(Hrx) -= 1
                            Else
                                BossFlag = False
                            End If
                        End If
                        ' After entering, 28 bounces horizontally by reversing Es at the 0 and 640
                        ' edges.
                        If BossFlag = False And EnemyNum(Hrx) = 28 Then
                            If Ex(Hrx) <= Nothing Or Ex(Hrx) >= 640 Then
                                Es(Hrx) = -Es(Hrx)
                            End If
                        End If

                        Qu(Px, Py - 10, Px + 100, Py + 20)
                        ' COM steers Px and Py itself. Outside NTR, during KuzuSleep it heads for
                        ' the spot 200 px left of and 5 px above the first 99, and fires only on
                        ' exact alignment. During NTR it heads for 42 and fires constantly.
                        If COM Then
                            If E23Sco = -1000 Then
                                ' In stage 5, while the 23 death sequence is idle, COM walks Px
                                ' right until it reaches 450.
                                If Px < 450 And MAPNUMS = 5 Then
                                    Px += 1
                                End If
                            End If
                            If KuzuSleep <> 0 Then
                                If NTR = False Then
                                    BallActive = False
                                    For KS5X As Integer = 1 To Hr
                                        If EnemyNum(KS5X) = 99 Then
                                            If Px > Ex(KS5X) - 200 Then
                                                Px -= 1
                                            End If
                                            If Px < Ex(KS5X) - 200 Then
                                                Px += 1
                                            End If
                                            If Py > Ey(KS5X) - 5 Then
                                                Py -= 1
                                            End If
                                            If Py < Ey(KS5X) - 5 Then
                                                Py += 1
                                            End If
                                            If Py = Ey(KS5X) - 5 And Px = Ex(KS5X) - 200 Then
                                                BallActive = True
                                            End If
                                            Exit For
                                        End If
                                    Next
                                Else
                                    BallActive = True
                                    For KS5X As Integer = 1 To Hr
                                        If EnemyNum(KS5X) = 42 Then
                                            If Px > Ex(KS5X) Then
                                                Px -= 1
                                            Else
                                                Px += 1
                                            End If
                                            If Py > Ey(KS5X) Then
                                                Py -= 1
                                            Else
                                                Py += 1
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            ' Keeps Py in the 150 to 320 band, the band pattern 11 spares.
                            If E30X Then
                                If Py < 150 Then
                                    Py = 150
                                End If
                                If Py > 320 Then
                                    Py = 320
                                End If
                            End If

                            ' All of these 1 px random steps happen within one frame, until Px,Py
                            ' is out of the touch box. The screen therefore shows a single jump.
                            Do While Px <= Ex(Hrx) And Px + 100 >= Ex(Hrx) And Py - 10 <= Ey(Hrx) And Py + 20 >= Ey(Hrx) And COM

                                Select Case Int(Rnd() * 4)
                                    Case 0
                                        If Px + 1 < 640 Then
                                            Px += 1
                                        End If
                                    Case 1
                                        If Px - 1 > 0 Then
                                            Px -= 1
                                        End If
                                    Case 2
                                        If Py + 1 < 480 Then
                                            Py += 1
                                        End If
                                    Case 3
                                        If Py - 1 > 0 Then
                                            Py -= 1
                                        End If
                                End Select
                            Loop
                            ' COM does not fire while the 42 death sequence runs.
                            If KuzuSco <> -1000 Then
                                BallActive = False
                            End If
                        End If
                        ' Touching any enemy costs 2 HP per frame of overlap.
                        If Px <= Ex(Hrx) And Px + 100 >= Ex(Hrx) And Py - 10 <= Ey(Hrx) And Py + 20 >= Ey(Hrx) Then
                            ' Contact is tested after the COM escape loop, which ends only once
                            ' Px,Py is out of this same box. Under COM this enemy therefore never
                            ' costs HP by contact.
                            HP = HP - 2
                        End If
                        ' A positive Es moves left. A positive Esy moves down.
                        Ex(Hrx) -= Es(Hrx)
                        Ey(Hrx) += Esy(Hrx)

                        If EActiveBall(Hrx) Then
                            ' EActiveBallNum selects the firing pattern. Each frame at most one
                            ' Case runs for this enemy, and each spawned bullet takes the lowest
                            ' free EBall slot.
                            Select Case EActiveBallNum(Hrx)
                                Case 1
                                    ' Pattern 1 has a 1 in 10 chance a frame. Speeds are 1 to 3 on
                                    ' each axis with a random sign.
                                    If Int(Rnd() * 10) = Nothing Then
                                        For RART As Integer = 1 To Hr
                                            If EBall(RART) = False Then
                                                EBall(RART) = True
                                                ' Bullets start 20 px left of the enemy, at its
                                                ' height.
                                                Ebx(RART) = Ex(Hrx) - 20
                                                Eby(RART) = Ey(Hrx)
                                                Select Case Int(Rnd() * 2)
                                                    Case 0
                                                        Ebxx(RART) = Int(Rnd() * 3) + 1
                                                    Case 1
                                                        Ebxx(RART) = -(Int(Rnd() * 3) + 1)
                                                End Select
                                                Select Case Int(Rnd() * 2)
                                                    Case 0
                                                        Ebyy(RART) = Int(Rnd() * 3) + 1
                                                    Case 1
                                                        Ebyy(RART) = -(Int(Rnd() * 3) + 1)
                                                End Select

                                                ' Est takes the enemy's EActiveBallName, so the
                                                ' bullet text matches the enemy that fired it.
                                                Est(RART) = EActiveBallName(Hrx)
                                                EbBound(RART) = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Case 2
                                    ' Pattern 2 has a 1 in 30 chance a frame. It moves 3 px left
                                    ' and 1 to 2 px up or down.
                                    If Int(Rnd() * 30) = Nothing Then
                                        For RART As Integer = 1 To Hr
                                            If EBall(RART) = False Then
                                                EBall(RART) = True
                                                Ebx(RART) = Ex(Hrx) - 20
                                                Eby(RART) = Ey(Hrx)
                                                Ebxx(RART) = 3
                                                Select Case Int(Rnd() * 2)
                                                    Case 0
                                                        Ebyy(RART) = Int(Rnd() * 2) + 1
                                                    Case 1
                                                        Ebyy(RART) = -(Int(Rnd() * 2) + 1)
                                                End Select
                                                Est(RART) = EActiveBallName(Hrx)
                                                EbBound(RART) = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Case 3
                                    ' Int(Rnd() * 1) is always 0, so this chance test always
                                    ' passes and only the other two conditions gate the shot. This
                                    ' pattern fires every frame once E11Sco is idle and Ex is at
                                    ' or left of 400.
                                    If Int(Rnd() * 1) = Nothing And E11Sco = -1000 And Ex(Hrx) <= 400 Then
                                        ' Clearing BossFlag here gives fire back to the player
                                        ' once the boss has stopped at x 400.
                                        BossFlag = False
                                        For RART As Integer = 1 To Hr
                                            If EBall(RART) = False Then
                                                EBall(RART) = True
                                                Ebx(RART) = Ex(Hrx) - 20
                                                Eby(RART) = Ey(Hrx) + 50
                                                Ebxx(RART) = 4
                                                ' E11Num sweeps between 0 and 30 in steps of 2, so
                                                ' the vertical speed sweeps from -15 to 15 and back,
                                                ' drawing a fan. E11Num and E11Bo are shared with
                                                ' patterns 4, 5 and 18, so several of these emitters
                                                ' advance one common sweep.
                                                Ebyy(RART) = E11Num - 15
                                                Est(RART) = EActiveBallName(Hrx)
                                                EbBound(RART) = False
                                                If E11Bo = False Then
                                                    E11Num += 2
                                                Else
                                                    E11Num -= 2
                                                End If
                                                If E11Num >= 30 Then
                                                    E11Bo = True
                                                End If
                                                If E11Num <= Nothing Then
                                                    E11Bo = False
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Case 4
                                    ' Uses the same gate as pattern 3: E11Sco must be idle and Ex
                                    ' at or left of 400.
                                    If Int(Rnd() * 1) = Nothing And E11Sco = -1000 And Ex(Hrx) <= 400 Then
                                        BossFlag = False
                                        For RART As Integer = 1 To Hr
                                            If EBall(RART) = False Then
                                                EBall(RART) = True
                                                Ebx(RART) = Ex(Hrx) - 20
                                                Eby(RART) = Ey(Hrx) + 50
                                                Ebxx(RART) = 4
                                                ' Sweeps E11Num between 5 and 25 in steps of 1,
                                                ' giving vertical speeds from -10 to 10.
                                                Ebyy(RART) = E11Num - 15
                                                Est(RART) = EActiveBallName(Hrx)
                                                EbBound(RART) = False
                                                If E11Bo = False Then
                                                    E11Num += 1
                                                Else
                                                    E11Num -= 1
                                                End If
                                                If E11Num >= 25 Then
                                                    E11Bo = True
                                                End If
                                                If E11Num <= 5 Then
                                                    E11Bo = False
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Case 5
                                    ' Above Eb 50, the sweep is 0 to 60 in steps of 1, giving
                                    ' speeds from -30 to 30. At 50 or below, it fires two bullets
                                    ' a frame with a tighter sweep, 0 to 10 in steps of 2, giving
                                    ' speeds from -5 to 5.
                                    If Eb(Hrx) > 50 Then
                                        If Int(Rnd() * 1) = Nothing And E11Sco = -1000 And Ex(Hrx) <= 400 Then
                                            BossFlag = False
                                            For RART As Integer = 1 To Hr
                                                If EBall(RART) = False Then
                                                    EBall(RART) = True
                                                    Ebx(RART) = Ex(Hrx) - 20
                                                    Eby(RART) = Ey(Hrx) + 50
                                                    Ebxx(RART) = 3
                                                    Ebyy(RART) = E11Num - 30
                                                    Est(RART) = EActiveBallName(Hrx)
                                                    EbBound(RART) = False
                                                    If E11Bo = False Then
                                                        E11Num += 1
                                                    Else
                                                        E11Num -= 1
                                                    End If
                                                    If E11Num >= 60 Then
                                                        E11Bo = True
                                                    End If
                                                    If E11Num <= Nothing Then
                                                        E11Bo = False
                                                    End If
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Else
                                        For RART2 As Integer = 1 To 2
                                            ' The two shots share E11Num, so each frame moves the
                                            ' sweep two steps.
                                            If Int(Rnd() * 1) = Nothing And E11Sco = -1000 And Ex(Hrx) <= 400 Then
                                                BossFlag = False
                                                For RART As Integer = 1 To Hr
                                                    If EBall(RART) = False Then
                                                        EBall(RART) = True
                                                        Ebx(RART) = Ex(Hrx) - 20
                                                        Eby(RART) = Ey(Hrx) + 50
                                                        Ebxx(RART) = 3
                                                        Ebyy(RART) = E11Num - 5
                                                        Est(RART) = EActiveBallName(Hrx)
                                                        EbBound(RART) = False
                                                        If E11Bo = False Then
                                                            E11Num += 2
                                                        Else
                                                            E11Num -= 2
                                                        End If
                                                        If E11Num >= 10 Then
                                                            E11Bo = True
                                                        End If
                                                        If E11Num <= Nothing Then
                                                            E11Bo = False
                                                        End If
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                Case 6
                                    ' 1 in 20 chance a frame, spawning a bomb (EnemyNum 17) 100 px
                                    ' right of and 80 px below the spawner. It moves right and
                                    ' bursts after 50 frames.
                                    If Int(Rnd() * 20) = Nothing And Ex(Hrx) >= 0 Then
                                        ' Ex >= 0 keeps the spawner quiet until its entrance from
                                        ' x -199 is over. The first bomb then clears BossFlag.
                                        BossFlag = False
                                        For SYO As Integer = 1 To Hr
                                            If Enemy(SYO) = False Then
                                                ' This bomb is written directly rather than through
                                                ' SelectEnemy, so its Eh stays 30. Es -5 carries it
                                                ' right 5 px a frame. Its Eg matches the case-17
                                                ' text, so it bursts the same way.
                                                Ex(SYO) = Ex(Hrx) + 100
                                                Ey(SYO) = Ey(Hrx) + 80
                                                EActiveBall(SYO) = False
                                                Ebound(SYO) = False
                                                EBom(SYO) = False
                                                Enemy(SYO) = True
                                                EScore(SYO) = 200
                                                Eb(SYO) = 5
                                                Eg(SYO) = "└(゜ω。)┐"
                                                Eh(SYO) = 30
                                                Es(SYO) = -5
                                                Esy(SYO) = 0
                                                EBom(SYO) = True
                                                EnemyNum(SYO) = 17
                                                EBomCoundDown(SYO) = 50
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Case 7
                                    If Eb(Hrx) > 100 Then
                                        ' E23num is a single shared counter, so one bounce bullet
                                        ' is fired every third frame. The spawn point must lie
                                        ' between y 0 and 460 and Ex at or left of 500. Above Eb
                                        ' 100 the speeds are 3 and ±3, otherwise 2 and ±6. E23Bo
                                        ' picks the sign, and it flips whenever any bouncing enemy
                                        ' hits an edge.
                                        E23num += 1
                                        If E23num >= 3 Then
                                            E23num = Nothing
                                            For RART As Integer = 1 To Hr
                                                If EBall(RART) = False And Ey(Hrx) + 50 > 0 And Ey(Hrx) + 50 < 460 And Ex(Hrx) <= 500 Then
                                                    BossFlag = False
                                                    EBall(RART) = True
                                                    Ebx(RART) = Ex(Hrx) - 20
                                                    Eby(RART) = Ey(Hrx) + 50
                                                    Ebxx(RART) = 3
                                                    If E23Bo Then
                                                        Ebyy(RART) = 3
                                                    Else
                                                        Ebyy(RART) = -3
                                                    End If

                                                    ' EbBound makes these bullets reverse at y 0 and 460
                                                    ' instead of leaving through the top or bottom.
                                                    EbBound(RART) = True
                                                    Est(RART) = EActiveBallName(Hrx)
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Else
                                        E23num += 1
                                        If E23num >= 3 Then
                                            E23num = Nothing
                                            For RART As Integer = 1 To Hr
                                                If EBall(RART) = False And Ey(Hrx) + 50 > 0 And Ey(Hrx) + 50 < 460 And Ex(Hrx) <= 500 Then
                                                    BossFlag = False
                                                    EBall(RART) = True
                                                    Ebx(RART) = Ex(Hrx) - 20
                                                    Eby(RART) = Ey(Hrx) + 50
                                                    Ebxx(RART) = 2
                                                    If E23Bo Then
                                                        Ebyy(RART) = 6
                                                    Else
                                                        Ebyy(RART) = -6
                                                    End If

                                                    EbBound(RART) = True
                                                    Est(RART) = EActiveBallName(Hrx)
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                Case 8
                                    ' E25NumSL and E25Num are per slot. Every 12 frames this fires
                                    ' with x speed E25Num from 1 to 10 and y speed E25Num-6 from
                                    ' -5 to 4, then wraps after 10.
                                    E25NumSL(Hrx) += 1
                                    If E25NumSL(Hrx) >= 12 Then
                                        E25NumSL(Hrx) = Nothing
                                        E25Num(Hrx) += 1
                                        For RART As Integer = 1 To Hr
                                            If EBall(RART) = False Then
                                                BossFlag = False
                                                EBall(RART) = True
                                                Ebx(RART) = Ex(Hrx) - 20
                                                Eby(RART) = Ey(Hrx)
                                                Ebxx(RART) = E25Num(Hrx)
                                                Ebyy(RART) = E25Num(Hrx) - 6

                                                If E25Num(Hrx) >= 10 Then
                                                    E25Num(Hrx) = Nothing
                                                End If
                                                Est(RART) = EActiveBallName(Hrx)
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Case 10
                                    ' The drain and all firing stop once E28Sco leaves -1000,
                                    ' which the defeat test below does. After a defeat this block
                                    ' therefore stays inactive.
                                    If E28Sco = -1000 Then
                                        ' Timer counts seconds since midnight, so Eb drains by 2
                                        ' once a second regardless of frame rate.
                                        If Timer - E28Timer >= 1 Then
                                            E28Timer = Timer
                                            Eb(Hrx) -= 2
                                        End If
                                        If Eb(Hrx) <= Nothing Then
                                            E28Sco = 100
                                        End If
                                        ' While Es is negative (moving right), every 15 frames a
                                        ' bouncing bullet leaves x 620. Its y sweeps between 10
                                        ' and 400 in steps of 10, and its vertical speed grows by
                                        ' one each shot. Moving the other way, the vertical speed
                                        ' resets and every 100 frames 15 bullets spray upward.
                                        ' E28NumSL serves both counts.
                                        If Es(Hrx) < Nothing Then
                                            E28NumSL += 1
                                            If E28NumSL >= 15 Then
                                                E28NumSL = Nothing
                                                E28Num += 1
                                                If E28Bo = False Then
                                                    E28Num2 += 10
                                                Else
                                                    E28Num2 -= 10
                                                End If
                                                If E28Num2 >= 400 Then
                                                    E28Bo = True
                                                End If
                                                If E28Num2 <= 10 Then
                                                    E28Bo = False
                                                End If
                                                For RART As Integer = 1 To Hr
                                                    If EBall(RART) = False Then
                                                        EBall(RART) = True
                                                        Ebx(RART) = 620
                                                        Eby(RART) = E28Num2
                                                        Ebxx(RART) = 5
                                                        Ebyy(RART) = E28Num
                                                        EbBound(RART) = True
                                                        Est(RART) = EActiveBallName(Hrx)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        Else
                                            ' E28Num resets on every frame the boss moves left.
                                            ' The next rightward run therefore starts its vertical
                                            ' speeds from 1 again.
                                            E28Num = Nothing
                                            E28NumSL += 1
                                            If E28NumSL >= 100 Then
                                                E28NumSL = Nothing
                                                For BUF5 As Integer = 1 To 15
                                                    For RART As Integer = 1 To Hr
                                                        If EBall(RART) = False Then
                                                            EBall(RART) = True
                                                            EbBound(RART) = False
                                                            Ebx(RART) = Ex(Hrx)
                                                            Eby(RART) = Ey(Hrx)
                                                            ' A 0 x speed becomes 1, so each sprayed bullet
                                                            ' drifts sideways.
                                                            Ebxx(RART) = Int(Rnd() * 5) - 2
                                                            If Ebxx(RART) = Nothing Then
                                                                Ebxx(RART) = 1
                                                            End If
                                                            Ebyy(RART) = -Int(Rnd() * 6)
                                                            Est(RART) = "ﾅｽﾋﾞ"
                                                            Exit For
                                                        End If
                                                    Next
                                                Next
                                            End If
                                        End If
                                    End If
                                Case 11
                                    If BossFlag = False Then
                                        ' Pattern 11 stops its enemy once it is left of 600, then
                                        ' fires a speed-10 horizontal bullet every frame.
                                        If Ex(Hrx) < 600 Then
                                            ' Es 0 stops the horizontal move. A 30 spawned with
                                            ' Esy 3 and Ebound still moves vertically and bounces.
                                            Es(Hrx) = 0
                                        End If
                                        If E30X = False Then
                                            ' Outside the band from 150 to 320, Py loses 1 HP a
                                            ' frame, unless E30X is set.
                                            If Py < 150 Or Py > 320 Then
                                                HP = HP - 1
                                            End If
                                        End If
                                        ' Patterns 11 and 13 search only up to Hr-1, so they never
                                        ' take slot Hr, which the sprite-over display treats as overflow.
                                        For RART As Integer = 1 To Hr - 1
                                            If EBall(RART) = False Then
                                                EBall(RART) = True
                                                Ebx(RART) = Ex(Hrx) - 20
                                                Eby(RART) = Ey(Hrx)
                                                ' Ebxx 10 sends each bullet left 10 px a frame along
                                                ' the enemy's own row.
                                                Ebxx(RART) = 10
                                                Ebyy(RART) = 0
                                                Est(RART) = EActiveBallName(Hrx)
                                                EbBound(RART) = False
                                                Exit For
                                            End If
                                        Next

                                    End If
                                Case 12
                                    If BossFlag = False And E32Sco = -1000 Then
                                        ' E32Wz picks one of four waves. Each wave runs until
                                        ' E32WzNum reaches 20, or 70 for wave 1, then a new wave
                                        ' is drawn at random.
                                        Select Case E32Wz
                                            Case 0
                                                ' E32NumSL, E32Num and E32WzNum are single counters
                                                ' rather than per-slot ones. Pattern 13 also reads
                                                ' E32NumSL, and fires when it equals 5.
                                                E32NumSL += 1
                                                ' The firing gap shrinks as Eb falls. For example,
                                                ' Eb 400 gives 2 + 10 = 12, so it fires every 13th
                                                ' frame, and Eb 0 fires every 3rd frame.
                                                If E32NumSL > 2 + (Eb(Hrx) / 40) Then
                                                    E32NumSL = Nothing
                                                    E32Num += 1
                                                    If E32Num >= 15 Then
                                                        E32Num = Nothing
                                                    End If
                                                    For RART As Integer = 1 To Hr
                                                        ' These enemies are written directly, not through
                                                        ' SelectEnemy, so their Eh stays 50 rather than
                                                        ' being multiplied by 4.
                                                        If Enemy(RART) = False Then
                                                            EScore(RART) = 300
                                                            Eb(RART) = 100
                                                            Eg(RART) = "ﾍ(ﾟ∀ﾟﾍ)ｱﾋｬ"
                                                            Ex(RART) = Ex(Hrx) - 20
                                                            Ey(RART) = Ey(Hrx) + 50
                                                            Eh(RART) = 50
                                                            ' E32Num runs 0 to 14, so Es -E32Num moves each
                                                            ' enemy right by 0 to 14 px a frame, and Esy runs
                                                            ' from -6 to 8.
                                                            Es(RART) = -E32Num
                                                            Esy(RART) = E32Num - 6
                                                            EActiveBall(RART) = False
                                                            Ebound(RART) = False
                                                            Enemy(RART) = True
                                                            Exit For
                                                        End If
                                                    Next
                                                    E32WzNum += 1
                                                    If E32WzNum >= 20 Then
                                                        E32WzNum = Nothing
                                                        E32Wz = Int(Rnd() * 4)
                                                    End If
                                                End If
                                            Case 1
                                                E32NumSL += 1
                                                ' Wave 1 fires bullets rather than enemies, and its
                                                ' gap uses Eb / 80, so it fires faster. For example,
                                                ' Eb 400 gives 2 + 5 = 7, so it fires every 8th
                                                ' frame.
                                                If E32NumSL > 2 + (Eb(Hrx) / 80) Then
                                                    E32NumSL = Nothing
                                                    E32Num += 1
                                                    If E32Num >= 10 Then
                                                        E32Num = Nothing
                                                    End If
                                                    For RART As Integer = 1 To Hr
                                                        If EBall(RART) = False Then
                                                            Est(RART) = "ﾎ､ﾎｹﾞﾎｹﾞ"
                                                            Ebx(RART) = Ex(Hrx) - 20
                                                            Eby(RART) = Ey(Hrx) + 50
                                                            ' E32Num runs 0 to 9 here, so -E32Num sends the
                                                            ' bullet right by 0 to 9 px a frame.
                                                            Ebxx(RART) = -E32Num
                                                            Ebyy(RART) = E32Num - 6
                                                            EBall(RART) = True
                                                            EbBound(RART) = False
                                                            Exit For
                                                        End If
                                                    Next
                                                    E32WzNum += 1
                                                    If E32WzNum >= 70 Then
                                                        E32WzNum = Nothing
                                                        E32Wz = Int(Rnd() * 4)
                                                    End If
                                                End If
                                            Case 2
                                                E32NumSL += 1
                                                If E32NumSL > 2 + (Eb(Hrx) / 80) Then
                                                    E32NumSL = Nothing
                                                    E32Num += 1
                                                    If E32Num >= 10 Then
                                                        E32Num = Nothing
                                                    End If
                                                    For RART As Integer = 1 To Hr
                                                        If Enemy(RART) = False Then
                                                            EScore(RART) = 300
                                                            Eb(RART) = 100
                                                            Eg(RART) = "ﾌﾟｷﾞｬｰ(^Д^)9m"
                                                            Ex(RART) = 660
                                                            ' E32Num wraps to 0 after 9, so these enter at y 0
                                                            ' to 576 in steps of 64.
                                                            Ey(RART) = E32Num * 64
                                                            Eh(RART) = 50
                                                            Es(RART) = E32Num
                                                            Esy(RART) = E32Num - 6
                                                            Ebound(RART) = False
                                                            Enemy(RART) = True
                                                            EActiveBall(RART) = False
                                                            Exit For
                                                        End If
                                                    Next
                                                    E32WzNum += 1
                                                    If E32WzNum >= 20 Then
                                                        E32WzNum = Nothing
                                                        E32Wz = Int(Rnd() * 4)
                                                    End If
                                                End If
                                            Case 3
                                                E32NumSL += 1
                                                If E32NumSL > 2 + (Eb(Hrx) / 40) Then
                                                    E32NumSL = Nothing
                                                    E32Num += 1
                                                    If E32Num >= 5 Then
                                                        E32Num = Nothing
                                                    End If
                                                    For RART As Integer = 1 To Hr
                                                        If Enemy(RART) = False Then
                                                            Enemy(RART) = True
                                                            EScore(RART) = 300
                                                            Eb(RART) = 100
                                                            Eg(RART) = "ﾌﾟｷﾞｬｰ(^Д^)9m"
                                                            Ex(RART) = 660
                                                            Ey(RART) = Ey(Hrx) + 50
                                                            Eh(RART) = 50
                                                            Es(RART) = E32Num
                                                            Esy(RART) = E32Num - 6
                                                            Ebound(RART) = False
                                                            Enemy(RART) = True
                                                            EActiveBall(RART) = False
                                                            Exit For
                                                        End If
                                                    Next
                                                    For RART As Integer = 1 To Hr
                                                        If Enemy(RART) = False Then
                                                            Enemy(RART) = True
                                                            EScore(RART) = 300
                                                            Eb(RART) = 100
                                                            Eg(RART) = "m9(^Д^)ﾌﾟｷﾞｬｰ"
                                                            Ex(RART) = Ex(Hrx) - 20
                                                            ' The second enemy mirrors the first about y 320:
                                                            ' 640 - Ey + 50 against Ey + 50.
                                                            Ey(RART) = 640 - Ey(Hrx) + 50
                                                            Eh(RART) = 50
                                                            Es(RART) = -E32Num
                                                            Esy(RART) = -E32Num + 6
                                                            Ebound(RART) = False
                                                            Enemy(RART) = True
                                                            EActiveBall(RART) = False
                                                            Exit For
                                                        End If
                                                    Next
                                                    E32WzNum += 1
                                                    If E32WzNum >= 20 Then
                                                        E32WzNum = Nothing
                                                        E32Wz = Int(Rnd() * 4)
                                                    End If
                                                End If
                                        End Select
                                    End If
                                Case 13
                                    ' This fires on the frames when the shared E32NumSL counter of
                                    ' pattern 12 equals 5, so it keeps time with that wave timer.
                                    If E32NumSL = 5 Then
                                        For RART As Integer = 1 To Hr - 1
                                            If EBall(RART) = False Then
                                                EBall(RART) = True
                                                Ebx(RART) = Ex(Hrx) - 20
                                                Eby(RART) = Ey(Hrx)
                                                Ebxx(RART) = 10
                                                Ebyy(RART) = 0
                                                Est(RART) = EActiveBallName(Hrx)
                                                EbBound(RART) = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Case 14
                                    E35Num(Hrx) += 1
                                    If E35Num(Hrx) >= 10 Then
                                        For B35 As Integer = 1 To Hr
                                            If EBall(B35) = False Then
                                                EBall(B35) = True
                                                Ebx(B35) = Ex(Hrx)
                                                Eby(B35) = Ey(Hrx)
                                                ' Aimed so that 80 steps cover the gap. For example,
                                                ' an enemy at (580, 100) and Px,Py at (100, 260)
                                                ' give 6 and 2, and after 80 frames the bullet
                                                ' reaches (100, 260). A zero vector, with the enemy
                                                ' already on Px,Py, frees the slot again.
                                                Ebxx(B35) = (Ex(Hrx) - Px) / 80
                                                Ebyy(B35) = -(Ey(Hrx) - Py) / 80
                                                If Ebxx(B35) = Nothing And Ebyy(B35) = Nothing Then
                                                    EBall(B35) = False
                                                End If
                                                Est(B35) = EActiveBallName(Hrx)
                                                EbBound(B35) = False
                                                Exit For
                                            End If

                                        Next
                                        E35Num(Hrx) = Nothing
                                    End If
                                Case 15
                                    E36Num2(Hrx) += 1
                                    ' Pattern 15 removes its own enemy after 600 frames. It fires
                                    ' every 3rd frame, aimed to arrive in 20 steps.
                                    If E36Num2(Hrx) >= 600 Then
                                        E36Num2(Hrx) = Nothing
                                        Enemy(Hrx) = False
                                        EActiveBall(Hrx) = False
                                        Ebound(Hrx) = False
                                        EBom(Hrx) = False
                                    End If
                                    E36Num(Hrx) += 1
                                    If E36Num(Hrx) >= 3 Then
                                        For B36 As Integer = 1 To Hr
                                            If EBall(B36) = False Then
                                                EBall(B36) = True
                                                Ebx(B36) = Ex(Hrx)
                                                Eby(B36) = Ey(Hrx)
                                                ' For example, an enemy at (500, 100) and Px,Py at
                                                ' (100, 300) give 20 and 10, so each bullet reaches
                                                ' Px,Py in 20 frames.
                                                Ebxx(B36) = (Ex(Hrx) - Px) / 20
                                                Ebyy(B36) = -(Ey(Hrx) - Py) / 20
                                                If Ebxx(B36) = Nothing And Ebyy(B36) = Nothing Then
                                                    EBall(B36) = False
                                                End If
                                                Est(B36) = EActiveBallName(Hrx)
                                                EbBound(B36) = False
                                                Exit For
                                            End If

                                        Next
                                        E36Num(Hrx) = Nothing
                                    End If
                                Case 16
                                    ' Number 42 attacks only while its death sequence is idle,
                                    ' BossFlag is off and no lull (KuzuSleep) is running. The
                                    ' three Eb phases are above 400, above 200 up to 400, and 200
                                    ' or below. KuzuWz picks attack 1 to 4. Case Else draws one
                                    ' when KuzuWz is 0 or out of range.
                                    If KuzuSco = -1000 Then
                                        If BossFlag = False And KuzuSleep = 0 Then
                                            KuzuSl += 1
                                            KuzuSl2 += 1
                                            ' Esy is cleared on every attacking frame, so the 42
                                            ' does not move vertically while it attacks.
                                            Esy(Hrx) = Nothing
                                            If Eb(Hrx) > 400 Then
                                                Select Case KuzuWz
                                                    Case 1
                                                        DX.DeleteGraph(Aka)
                                                        ' Each frame of this attack deletes and reloads Aka,
                                                        ' which keeps the attack's image in place while the
                                                        ' other paths also swap Aka.
                                                        Aka = DX.LoadGraph("Aka\6.png")
                                                        ' KuzuSl > 10 fires on every 11th frame and then
                                                        ' restarts the count. KuzuNum steps 20 px and wraps
                                                        ' to 0 at 460.
                                                        If KuzuSl > 10 Then
                                                            KuzuNum += 20
                                                            If KuzuNum >= 460 Then
                                                                KuzuNum = Nothing
                                                            End If
                                                            For KS1 As Integer = 1 To Hr
                                                                If Enemy(KS1) = False Then
                                                                    ' The three enemies of each volley are written
                                                                    ' straight into free slots, so their Eh is not
                                                                    ' scaled by 4.
                                                                    Ex(KS1) = 640
                                                                    Ey(KS1) = 460
                                                                    Eb(KS1) = 3
                                                                    Eg(KS1) = "(∩´∀｀)∩ﾜｰｲ"
                                                                    Eh(KS1) = 28
                                                                    Es(KS1) = 6
                                                                    Esy(KS1) = 3
                                                                    EScore(KS1) = 600
                                                                    Ebound(KS1) = True
                                                                    Enemy(KS1) = True
                                                                    EActiveBall(KS1) = False
                                                                    EBom(KS1) = False
                                                                    Exit For
                                                                End If
                                                            Next
                                                            For KS2 As Integer = 1 To Hr
                                                                If Enemy(KS2) = False Then
                                                                    EScore(KS2) = 100
                                                                    Ex(KS2) = 640
                                                                    Ey(KS2) = 10
                                                                    Eb(KS2) = 1
                                                                    Eg(KS2) = "⊂二二二（　＾ω＾）二二⊃ﾌﾞｰﾝ"
                                                                    Eh(KS2) = 100
                                                                    Es(KS2) = 6
                                                                    Esy(KS2) = -3
                                                                    Ebound(KS2) = True
                                                                    Enemy(KS2) = True
                                                                    EActiveBall(KS2) = False
                                                                    EBom(KS2) = False
                                                                    Exit For
                                                                End If
                                                            Next
                                                            For KS3 As Integer = 1 To Hr
                                                                If Enemy(KS3) = False Then
                                                                    Eb(KS3) = 5
                                                                    Ex(KS3) = 640
                                                                    Ey(KS3) = KuzuNum
                                                                    Eg(KS3) = "ｷﾀ━━━━(ﾟ∀ﾟ)━━━━!!"
                                                                    Eh(KS3) = 54
                                                                    Es(KS3) = 12
                                                                    Esy(KS3) = Nothing
                                                                    EScore(KS3) = 500
                                                                    Ebound(KS3) = False
                                                                    Enemy(KS3) = True
                                                                    EActiveBall(KS3) = False
                                                                    EBom(KS3) = False

                                                                    Exit For
                                                                End If
                                                            Next
                                                            KuzuSl = Nothing
                                                            KuzuWz2 += 1
                                                            ' Each attack counts KuzuWz2 up to its own limit. It
                                                            ' then sets KuzuSleep to 500 for a lull and draws
                                                            ' the next attack.
                                                            If KuzuWz2 > 50 Then
                                                                KuzuWz2 = Nothing
                                                                KuzuSleep = 500
                                                                KuzuWz = Int(Rnd() * 4) + 1
                                                            End If
                                                        End If
                                                        ' KuzuSl2 is not used by attack 1 and is held at 0
                                                        ' on each of its frames.
                                                        KuzuSl2 = Nothing
                                                    Case 2
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\3.png")
                                                        ' Every 21st frame, a falling enemy drops from y 1
                                                        ' at x KuzuNum, which steps 50 px and wraps to 0 at
                                                        ' 640.
                                                        If KuzuSl > 20 Then
                                                            KuzuNum += 50
                                                            If KuzuNum >= 640 Then
                                                                KuzuNum = Nothing
                                                            End If
                                                            For KS4 As Integer = 1 To Hr
                                                                If Enemy(KS4) = False Then
                                                                    Eb(KS4) = 2
                                                                    Eg(KS4) = "m(_  _)m"
                                                                    Eh(KS4) = 25
                                                                    Es(KS4) = Nothing
                                                                    Esy(KS4) = 3

                                                                    Ey(KS4) = 1
                                                                    Ex(KS4) = KuzuNum
                                                                    EScore(KS4) = 400
                                                                    Ebound(KS4) = False
                                                                    Enemy(KS4) = True
                                                                    EActiveBall(KS4) = False
                                                                    EBom(KS4) = False
                                                                    Exit For

                                                                End If
                                                            Next
                                                            KuzuSl = Nothing
                                                            KuzuWz2 += 1
                                                            If KuzuWz2 > 70 Then
                                                                KuzuWz2 = Nothing
                                                                KuzuSleep = 500
                                                                KuzuWz = Int(Rnd() * 4) + 1
                                                            End If
                                                        End If
                                                        ' Every 61st frame, an enemy with firing pattern 1
                                                        ' enters at (640, 320).
                                                        If KuzuSl2 > 60 Then

                                                            For KS4 As Integer = 1 To Hr
                                                                If Enemy(KS4) = False Then
                                                                    EScore(KS4) = 5000
                                                                    Eb(KS4) = 40
                                                                    Eg(KS4) = "俺、山田太郎（｀ェ´）ﾋﾟｬｰ"
                                                                    Eh(KS4) = 60
                                                                    Es(KS4) = 5
                                                                    Esy(KS4) = Nothing
                                                                    Ex(KS4) = 640
                                                                    Ey(KS4) = 320
                                                                    Ebound(KS4) = True
                                                                    EActiveBallName(KS4) = "ﾋﾟｬｰ"
                                                                    EActiveBall(KS4) = True
                                                                    EActiveBallNum(KS4) = 1
                                                                    Enemy(KS4) = True
                                                                    EBom(KS4) = False
                                                                    Exit For
                                                                End If
                                                            Next
                                                            KuzuSl2 = Nothing
                                                        End If
                                                    Case 3
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\5.png")
                                                        ' Every 81st frame, a column of 23 enemies enters at
                                                        ' x 600 and y 20 to 460, plus one pattern-1 shooter
                                                        ' at x 699 and height KuzuNum.
                                                        If KuzuSl > 80 Then
                                                            KuzuNum2 = Nothing
                                                            KuzuNum += 50
                                                            If KuzuNum > 460 Then
                                                                KuzuNum = Nothing
                                                            End If
                                                            For KS5 As Integer = 1 To 23
                                                                KuzuNum2 += 20
                                                                For KS4 As Integer = 1 To Hr
                                                                    If Enemy(KS4) = False Then
                                                                        Ex(KS4) = 600
                                                                        Ey(KS4) = KuzuNum2
                                                                        Eb(KS4) = 1
                                                                        Eg(KS4) = "＼(^o^)／"
                                                                        Eh(KS4) = 20
                                                                        Es(KS4) = 5
                                                                        Esy(KS4) = Nothing
                                                                        EScore(KS4) = 100
                                                                        Ebound(KS4) = False
                                                                        EActiveBall(KS4) = False
                                                                        EBom(KS4) = False
                                                                        Enemy(KS4) = True
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            Next
                                                            For KS6 As Integer = 1 To Hr
                                                                If Enemy(KS6) = False Then
                                                                    EScore(KS6) = 5000
                                                                    Eb(KS6) = 40
                                                                    Eg(KS6) = "俺、山田太郎（｀ェ´）ﾋﾟｬｰ"
                                                                    Eh(KS6) = 60
                                                                    Es(KS6) = 5
                                                                    Esy(KS6) = Nothing
                                                                    Ex(KS6) = 699
                                                                    Ey(KS6) = KuzuNum
                                                                    Ebound(KS6) = True
                                                                    EActiveBallName(KS6) = "ﾋﾟｬｰ"
                                                                    EActiveBall(KS6) = True
                                                                    EActiveBallNum(KS6) = 1
                                                                    Enemy(KS6) = True
                                                                    EBom(KS6) = False
                                                                    Exit For
                                                                End If
                                                            Next
                                                            KuzuSl = Nothing
                                                            KuzuWz2 += 1
                                                            If KuzuWz2 > 10 Then
                                                                KuzuWz2 = Nothing
                                                                KuzuSleep = 500
                                                                KuzuWz = Int(Rnd() * 4) + 1
                                                            End If
                                                        End If
                                                    Case 4
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\4.png")
                                                        ' The emitter point walks KuzuP and KuzuP2 px a
                                                        ' frame and reverses at 0 and 640 across and at 0
                                                        ' and 460 down. It leaves one bullet per frame.
                                                        KuzuNum += KuzuP
                                                        KuzuNum2 += KuzuP2
                                                        If KuzuNum > 640 Then
                                                            KuzuP = -KuzuP
                                                            KuzuNum = 640
                                                        End If
                                                        If KuzuNum < 0 Then
                                                            KuzuP = -KuzuP
                                                            KuzuNum = 0
                                                        End If
                                                        If KuzuNum2 > 460 Then
                                                            KuzuP2 = -KuzuP2
                                                            KuzuNum2 = 460
                                                        End If
                                                        If KuzuNum2 < 0 Then
                                                            KuzuP2 = -KuzuP2
                                                            KuzuNum2 = 0
                                                        End If
                                                        For Bset As Integer = 1 To Hr
                                                            If EBall(Bset) = False Then
                                                                EBall(Bset) = True
                                                                Ebx(Bset) = KuzuNum
                                                                Eby(Bset) = KuzuNum2
                                                                Select Case Int(Rnd() * 2)
                                                                    Case 0
                                                                        ' Each speed is between 0.01 and about 3.01 in size,
                                                                        ' with a random sign, so no bullet starts still.
                                                                        Ebxx(Bset) = (Rnd() * 3) + 0.01
                                                                    Case 1
                                                                        Ebxx(Bset) = (-Rnd() * 3) - 0.01
                                                                End Select
                                                                Select Case Int(Rnd() * 2)
                                                                    Case 0
                                                                        Ebyy(Bset) = Rnd() * 3 + 0.01
                                                                    Case 1
                                                                        Ebyy(Bset) = -Rnd() * 3 - 0.01
                                                                End Select
                                                                Est(Bset) = "Rank"
                                                                EbBound(Bset) = False
                                                                Exit For
                                                            End If
                                                        Next
                                                        KuzuWz2 += 1
                                                        If KuzuWz2 > 2000 Then
                                                            KuzuWz2 = Nothing
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case Else
                                                        KuzuWz = Int(Rnd() * 4) + 1
                                                End Select
                                            End If

                                            ' KuzuWz, KuzuWz2 and the KuzuSl counters are not
                                            ' reset when Eb crosses 400 or 200. An attack in a new
                                            ' phase can therefore start partway through its count.
                                            If Eb(Hrx) <= 400 And Eb(Hrx) > 200 Then
                                                Select Case KuzuWz
                                                    Case 1
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\9.png")
                                                        ' -9876 in KuzuNum2 marks that the pair of EnemyNum
                                                        ' 30 has been spawned for this attack. Attacks that
                                                        ' write KuzuNum2 clear the mark,
                                                        ' so a later round can spawn another pair.
                                                        If KuzuNum2 <> -9876 Then
                                                            ' E30X turns off the band drain of the two 30s
                                                            ' spawned below and makes COM hold Py inside their
                                                            ' 150 to 320 band.
                                                            E30X = True
                                                            KuzuNum2 = -9876
                                                            For E30 As Integer = 1 To Hr
                                                                If Enemy(E30) = False Then
                                                                    EScore(E30) = 300
                                                                    EnemyNum(E30) = 30
                                                                    Eb(E30) = 100
                                                                    Eg(E30) = "ﾍ(ﾟ∀ﾟﾍ)ｱﾋｬ"
                                                                    Eh(E30) = 50
                                                                    Es(E30) = 1
                                                                    Esy(E30) = 3
                                                                    EActiveBallName(E30) = "ｱﾋｬ"
                                                                    EActiveBall(E30) = True
                                                                    EActiveBallNum(E30) = 11
                                                                    Ebound(E30) = True
                                                                    EBom(E30) = False
                                                                    Ex(E30) = 640
                                                                    ' The two 30s start at y 160 and 320. With pattern
                                                                    ' 11 they stop left of 600 and fire speed-10 bullets
                                                                    ' along their rows.
                                                                    Ey(E30) = 160
                                                                    Enemy(E30) = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                            For E30 As Integer = 1 To Hr
                                                                If Enemy(E30) = False Then
                                                                    EScore(E30) = 300
                                                                    EnemyNum(E30) = 30
                                                                    Eb(E30) = 100
                                                                    Eg(E30) = "ﾍ(ﾟ∀ﾟﾍ)ｱﾋｬ"
                                                                    Eh(E30) = 50
                                                                    Es(E30) = 1
                                                                    Esy(E30) = 3
                                                                    EActiveBallName(E30) = "ｱﾋｬ"
                                                                    EActiveBall(E30) = True
                                                                    EActiveBallNum(E30) = 11
                                                                    Ebound(E30) = True
                                                                    EBom(E30) = False
                                                                    Ex(E30) = 640
                                                                    Ey(E30) = 320
                                                                    Enemy(E30) = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        ' Every 6th frame, an enemy enters at x 650, moving
                                                        ' left 12 px a frame, at height KuzuNum, which steps
                                                        ' 50 px.
                                                        If KuzuSl > 5 Then
                                                            KuzuSl = Nothing
                                                            KuzuNum += 50
                                                            If KuzuNum > 460 Then
                                                                KuzuNum = Nothing
                                                            End If
                                                            For KS5 As Integer = 1 To Hr
                                                                If Enemy(KS5) = False Then
                                                                    Ex(KS5) = 650
                                                                    Ey(KS5) = KuzuNum
                                                                    Enemy(KS5) = True
                                                                    Eb(KS5) = 3
                                                                    Eg(KS5) = "ｷﾀ━━━━(ﾟ∀ﾟ)━━━━!!"
                                                                    Eh(KS5) = 54
                                                                    Es(KS5) = 12
                                                                    Esy(KS5) = Nothing
                                                                    EScore(KS5) = 500
                                                                    Ebound(KS5) = False
                                                                    EActiveBall(KS5) = False
                                                                    EBom(KS5) = False

                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        KuzuWz2 += 1
                                                        If KuzuWz2 > 1000 Then
                                                            ' Ending this attack frees every non-42 enemy and
                                                            ' every EBall.
                                                            For KS5 As Integer = 1 To Hr
                                                                If EnemyNum(KS5) <> 42 Then
                                                                    Enemy(KS5) = False
                                                                    Ex(KS5) = -39893
                                                                    Ey(KS5) = -1983
                                                                End If
                                                                EBall(KS5) = False
                                                                Ebx(KS5) = -9283
                                                                Eby(KS5) = -9833
                                                            Next
                                                            KuzuWz2 = Nothing
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case 2
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\10.png")
                                                        ' One bullet a frame, in the lowest free slot.
                                                        For Bset As Integer = 1 To Hr
                                                            If EBall(Bset) = False Then
                                                                EBall(Bset) = True
                                                                Ebx(Bset) = 320
                                                                Eby(Bset) = 230
                                                                ' Aimed from the screen centre (320, 230) at Px,Py,
                                                                ' arriving in 40 steps. A zero vector frees the
                                                                ' slot.
                                                                Ebxx(Bset) = (320 - Px) / 40
                                                                Ebyy(Bset) = (0 - (230 - Py)) / 40
                                                                If Ebxx(Bset) = Nothing And Ebyy(Bset) = Nothing Then
                                                                    EBall(Bset) = False
                                                                End If
                                                                Est(Bset) = "炎上"
                                                                EbBound(Bset) = False
                                                                Exit For
                                                            End If
                                                        Next
                                                        ' Every 11th frame, an enemy enters at x 640 and
                                                        ' fires one bullet 9 px a frame to the left. That
                                                        ' bullet's text is one the shot-cancel test never
                                                        ' removes.
                                                        If KuzuSl > 10 Then
                                                            KuzuNum += 30
                                                            If KuzuNum >= 460 Then
                                                                KuzuNum = Nothing
                                                            End If
                                                            For RRRT As Integer = 1 To Hr
                                                                If Enemy(RRRT) = False Then
                                                                    Enemy(RRRT) = True
                                                                    EActiveBall(RRRT) = False
                                                                    EBom(RRRT) = False

                                                                    Ebound(RRRT) = False
                                                                    Eb(RRRT) = 3
                                                                    Eg(RRRT) = "｡･ﾟ･(ﾉД`)･ﾟ･｡"
                                                                    Eh(RRRT) = 28
                                                                    Es(RRRT) = 7
                                                                    Esy(RRRT) = Nothing
                                                                    Ey(RRRT) = KuzuNum
                                                                    Ex(RRRT) = 640
                                                                    EScore(RRRT) = 100
                                                                    For KUZUR As Integer = 1 To Hr
                                                                        If EBall(KUZUR) = False Then
                                                                            EBall(KUZUR) = True
                                                                            Ebx(KUZUR) = 640
                                                                            Eby(KUZUR) = KuzuNum
                                                                            Ebxx(KUZUR) = 9
                                                                            Ebyy(KUZUR) = 0
                                                                            Est(KUZUR) = "(泣 )"
                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                    Exit For
                                                                End If
                                                            Next
                                                            KuzuSl = Nothing
                                                        End If
                                                        KuzuWz2 += 1
                                                        If KuzuWz2 > 1500 Then
                                                            KuzuWz2 = Nothing
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case 3
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\11.png")
                                                        KuzuWz2 += 1
                                                        ' KuzuWz2 is 1 only on the first frame of this
                                                        ' attack, so exactly one pattern-17 chaser is
                                                        ' spawned. Its Es and Esy are not set here because
                                                        ' pattern 17 rewrites them every frame.
                                                        If KuzuWz2 = 1 Then
                                                            For KUZU As Integer = 1 To Hr
                                                                If Enemy(KUZU) = False Then
                                                                    Enemy(KUZU) = True
                                                                    EActiveBall(KUZU) = True
                                                                    EActiveBallNum(KUZU) = 17
                                                                    EActiveBallName(KUZU) = "腐"
                                                                    EBom(KUZU) = False

                                                                    Ebound(KUZU) = True
                                                                    Ex(KUZU) = 640
                                                                    Ey(KUZU) = 230
                                                                    Eg(KUZU) = "┌(^o^┐)┐"
                                                                    ' At 12 per hit, the most any pattern outside Happi
                                                                    ' stage 10 deals, 19194545 takes about 1.6 million
                                                                    ' hits.
                                                                    Eb(KUZU) = 19194545

                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        ' After 1000 frames, every non-42 enemy and every
                                                        ' bullet is cleared, and the lull starts.
                                                        If KuzuWz2 > 1000 Then
                                                            KuzuWz2 = Nothing
                                                            For KS5 As Integer = 1 To Hr
                                                                If EnemyNum(KS5) <> 42 Then
                                                                    Enemy(KS5) = False
                                                                    Ex(KS5) = -39893
                                                                    Ey(KS5) = -1983
                                                                End If
                                                                EBall(KS5) = False
                                                                Ebx(KS5) = -9283
                                                                Eby(KS5) = -9833
                                                            Next
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case 4
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\12.png")
                                                        KuzuWz2 += 1
                                                        If KuzuWz2 = 1 Then
                                                            For KUZU As Integer = 1 To Hr
                                                                If Enemy(KUZU) = False Then
                                                                    Enemy(KUZU) = True
                                                                    ' A single EnemyNum 50 emitter sits at x 500. It
                                                                    ' bounces vertically and fires the pattern-18 sweep
                                                                    ' every frame for the 2000 frames of this attack.
                                                                    Ex(KUZU) = 500
                                                                    Ey(KUZU) = 230
                                                                    Eg(KUZU) = "(つд⊂)ｴｰﾝ"
                                                                    Eb(KUZU) = 999999
                                                                    Esy(KUZU) = 3
                                                                    Es(KUZU) = Nothing
                                                                    EActiveBall(KUZU) = True
                                                                    EActiveBallName(KUZU) = "(泣 )"
                                                                    EActiveBallNum(KUZU) = 18
                                                                    ' E11Num and E11Bo are reset so that pattern 18's
                                                                    ' sweep starts from the bottom.
                                                                    EnemyNum(KUZU) = 50
                                                                    E11Num = Nothing
                                                                    E11Bo = False

                                                                    Ebound(KUZU) = True
                                                                    EBom(KUZU) = False
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        If KuzuWz2 > 2000 Then
                                                            KuzuWz2 = Nothing
                                                            For KS5 As Integer = 1 To Hr
                                                                If EnemyNum(KS5) <> 42 Then
                                                                    Enemy(KS5) = False
                                                                    Ex(KS5) = -39893
                                                                    Ey(KS5) = -1983
                                                                End If
                                                                EBall(KS5) = False
                                                                Ebx(KS5) = -9283
                                                                Eby(KS5) = -9833
                                                            Next
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case Else
                                                        KuzuWz = Int(Rnd() * 4) + 1
                                                End Select

                                            End If

                                            If Eb(Hrx) <= 200 Then
                                                Select Case KuzuWz
                                                    Case 1
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\13.png")
                                                        ' Every 41st frame, a bomb enters at (640, 400). Its
                                                        ' Eg matches the pattern-24 text, so it bursts after
                                                        ' 100 frames.
                                                        If KuzuSl > 40 Then
                                                            KuzuSl = Nothing
                                                            For KS2 As Integer = 1 To Hr
                                                                If Enemy(KS2) = False Then
                                                                    Enemy(KS2) = True
                                                                    EScore(KS2) = 500
                                                                    Eb(KS2) = 10
                                                                    Eg(KS2) = "／^o^＼ﾌｯｼﾞｯｻｰﾝ"
                                                                    Eh(KS2) = 50
                                                                    Es(KS2) = 3
                                                                    Esy(KS2) = Nothing
                                                                    EBom(KS2) = True
                                                                    EBomCoundDown(KS2) = 100
                                                                    Ex(KS2) = 640
                                                                    Ey(KS2) = 400
                                                                    EActiveBall(KS2) = False
                                                                    Ebound(KS2) = False

                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        ' Every 81st frame, a pattern-8 shooter enters at x
                                                        ' 640 and height KuzuNum. EnemyNum 25 is set by hand
                                                        ' because it skips SelectEnemy.
                                                        If KuzuSl2 > 80 Then
                                                            KuzuSl2 = Nothing
                                                            KuzuNum += 40
                                                            If KuzuNum > 460 Then
                                                                KuzuNum = Nothing
                                                            End If


                                                            For KUZU7 As Integer = 1 To Hr
                                                                If Enemy(KUZU7) = False Then
                                                                    Enemy(KUZU7) = True
                                                                    EScore(KUZU7) = 500
                                                                    Eb(KUZU7) = 15
                                                                    Eg(KUZU7) = "┻━┻ミ＼(｀Д´＼)"
                                                                    Eh(KUZU7) = 75
                                                                    Es(KUZU7) = 2
                                                                    Esy(KUZU7) = Nothing
                                                                    EActiveBallName(KUZU7) = "┻━┻"
                                                                    EActiveBall(KUZU7) = True
                                                                    EActiveBallNum(KUZU7) = 8

                                                                    Ex(KUZU7) = 640
                                                                    Ey(KUZU7) = KuzuNum
                                                                    EBom(KUZU7) = False
                                                                    Ebound(KUZU7) = False
                                                                    EnemyNum(KUZU7) = 25

                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        KuzuWz2 += 1
                                                        If KuzuWz2 > 2000 Then
                                                            KuzuWz2 = Nothing
                                                            For KS5 As Integer = 1 To Hr
                                                                If EnemyNum(KS5) <> 42 Then
                                                                    Enemy(KS5) = False
                                                                    Ex(KS5) = -39893
                                                                    Ey(KS5) = -1983
                                                                End If
                                                                EBall(KS5) = False
                                                                Ebx(KS5) = -9283
                                                                Eby(KS5) = -9833
                                                            Next
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case 2
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\14.png")
                                                        ' The wall is rebuilt every 16th frame.
                                                        If KuzuSl > 15 Then
                                                            If KuzuBo Then
                                                                KuzuNum += 1
                                                            Else
                                                                KuzuNum -= 1
                                                            End If
                                                            ' KuzuNum is held between 1 and 22, so the two open
                                                            ' rows, KuzuNum and KuzuNum + 1, stay inside rows 1
                                                            ' to 23.
                                                            If KuzuNum < 1 Then
                                                                KuzuNum = 1
                                                                KuzuBo = True
                                                            End If
                                                            If KuzuNum > 22 Then
                                                                KuzuNum = 22
                                                                KuzuBo = False
                                                            End If
                                                            For KS6 As Integer = 1 To 23
                                                                For KS10 As Integer = 1 To Hr
                                                                    ' A wall of 23 rows at y 20 to 460, with rows
                                                                    ' KuzuNum and KuzuNum+1 left open. For example,
                                                                    ' KuzuNum 5 leaves y 100 and 120 open. The gap
                                                                    ' shifts one row every 16 frames and bounces between
                                                                    ' 1 and 22.
                                                                    If Enemy(KS10) = False And KuzuNum <> KS6 And KuzuNum <> KS6 - 1 Then
                                                                        Eb(KS10) = 20
                                                                        Eg(KS10) = "＼(^o^)／"
                                                                        Eh(KS10) = 20
                                                                        Es(KS10) = 12
                                                                        Esy(KS10) = Nothing
                                                                        EScore(KS10) = 100
                                                                        Ebound(KS10) = False
                                                                        Enemy(KS10) = True
                                                                        EActiveBall(KS10) = False
                                                                        Ex(KS10) = 640
                                                                        Ey(KS10) = KS6 * 20
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            Next
                                                            KuzuSl = Nothing
                                                        End If
                                                        KuzuWz2 += 1
                                                        If KuzuWz2 > 2000 Then
                                                            KuzuWz2 = Nothing
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case 3
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\15.png")
                                                        ' Every 11th frame, ten bullets leave x 640 at
                                                        ' height KuzuNum, which bounces between 0 and 460 in
                                                        ' steps of 20.
                                                        If KuzuSl > 10 Then
                                                            KuzuSl = Nothing
                                                            If KuzuBo = False Then
                                                                KuzuNum += 20
                                                                If KuzuNum > 460 Then
                                                                    KuzuNum = 460
                                                                    KuzuBo = True
                                                                End If
                                                            Else
                                                                KuzuNum -= 20
                                                                If KuzuNum < Nothing Then
                                                                    KuzuNum = Nothing
                                                                    KuzuBo = False
                                                                End If
                                                            End If

                                                            ' kuzuT is incremented before use, so the ten
                                                            ' bullets get vertical speeds from -4 to 5.
                                                            Dim kuzuT As Long = -5
                                                            For KS5 As Integer = 1 To 10
                                                                kuzuT += 1
                                                                For K5 As Integer = 1 To Hr
                                                                    If EBall(K5) = False Then
                                                                        EBall(K5) = True
                                                                        Ebx(K5) = 640
                                                                        Eby(K5) = KuzuNum
                                                                        Ebxx(K5) = 6
                                                                        Ebyy(K5) = kuzuT
                                                                        Est(K5) = "cookie"
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            Next
                                                        End If

                                                        ' Every 31st frame, a bouncing enemy enters at x 640
                                                        ' and height KuzuNum.
                                                        If KuzuSl2 > 30 Then
                                                            KuzuSl2 = Nothing
                                                            For K3 As Integer = 1 To Hr
                                                                If Enemy(K3) = False Then
                                                                    Eb(K3) = 3
                                                                    Eg(K3) = "(∩´∀｀)∩ﾜｰｲ"
                                                                    Eh(K3) = 28
                                                                    Es(K3) = 4
                                                                    Esy(K3) = 3
                                                                    EScore(K3) = 600
                                                                    Ebound(K3) = True
                                                                    Ex(K3) = 640
                                                                    Ey(K3) = KuzuNum
                                                                    Enemy(K3) = True
                                                                    EActiveBall(K3) = False
                                                                    EBom(K3) = False
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If

                                                        KuzuWz2 += 1
                                                        If KuzuWz2 > 1500 Then
                                                            KuzuWz2 = Nothing
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case 4
                                                        DX.DeleteGraph(Aka)
                                                        Aka = DX.LoadGraph("Aka\16.png")
                                                        ' The emitter point bounces within 0 to 640 by 0 to
                                                        ' 460. This phase raises a step of ±1 to ±3.
                                                        KuzuNum += KuzuP
                                                        KuzuNum2 += KuzuP2
                                                        ' Steps of ±1 become ±3, and steps already at ±3 are
                                                        ' kept, so this phase moves the emitter three times
                                                        ' as fast as attack 4 of the first phase.
                                                        If KuzuP = -1 Then
                                                            KuzuP = -3
                                                        End If
                                                        If KuzuP = 1 Then
                                                            KuzuP = 3
                                                        End If
                                                        If KuzuP2 = -1 Then
                                                            KuzuP2 = -3
                                                        End If
                                                        If KuzuP2 = 1 Then
                                                            KuzuP2 = 3
                                                        End If

                                                        If KuzuNum > 640 Then
                                                            KuzuP = -KuzuP
                                                            KuzuNum = 640
                                                        End If
                                                        If KuzuNum < 0 Then
                                                            KuzuP = -KuzuP
                                                            KuzuNum = 0
                                                        End If
                                                        If KuzuNum2 > 460 Then
                                                            KuzuP2 = -KuzuP2
                                                            KuzuNum2 = 460
                                                        End If
                                                        If KuzuNum2 < 0 Then
                                                            KuzuP2 = -KuzuP2
                                                            KuzuNum2 = 0
                                                        End If
                                                        For KS50 As Integer = 1 To Hr
                                                            If EBall(KS50) = False Then
                                                                EBall(KS50) = True
                                                                Ebx(KS50) = KuzuNum
                                                                Eby(KS50) = KuzuNum2
                                                                Select Case Int(Rnd() * 2)
                                                                    Case 0
                                                                        Ebxx(KS50) = (Rnd() * 3) + 0.01
                                                                    Case 1
                                                                        Ebxx(KS50) = (-Rnd() * 3) - 0.01
                                                                End Select
                                                                Select Case Int(Rnd() * 2)
                                                                    Case 0
                                                                        Ebyy(KS50) = Rnd() * 3 + 0.01
                                                                    Case 1
                                                                        Ebyy(KS50) = -Rnd() * 3 - 0.01
                                                                End Select
                                                                Est(KS50) = "Rank"
                                                                EbBound(KS50) = False
                                                                Exit For
                                                            End If
                                                        Next
                                                        KuzuWz2 += 1
                                                        If KuzuWz2 > 2000 Then
                                                            KuzuWz2 = Nothing
                                                            KuzuSleep = 500
                                                            KuzuWz = Int(Rnd() * 4) + 1
                                                        End If
                                                    Case Else
                                                        KuzuWz = Int(Rnd() * 4) + 1
                                                End Select
                                            End If
                                        End If
                                        ' The lull runs only while KuzuSleep is above 1. During
                                        ' it, the attack block above is skipped because it needs
                                        ' KuzuSleep to be 0.
                                        If KuzuSleep > 1 Then
                                            ' The first lull frame drops straight to 400 and
                                            ' spawns one EnemyNum 99 at x -50 moving right.
                                            ' KuzuSleep then counts down to 1.
                                            If KuzuSleep = 500 Then
                                                KuzuSleep = 400
                                            End If

                                            If KuzuSleep = 400 Then
                                                ' The 99 enters at x -50, y 230 and drifts right. A
                                                ' shot steers it vertically, and touching the 42
                                                ' starts NTR.
                                                For KUZUMF As Integer = 1 To Hr
                                                    If Enemy(KUZUMF) = False Then
                                                        Enemy(KUZUMF) = True
                                                        Ex(KUZUMF) = -50
                                                        Ey(KUZUMF) = 230
                                                        Eb(KUZUMF) = 1
                                                        Es(KUZUMF) = -1
                                                        Esy(KUZUMF) = Nothing
                                                        EActiveBall(KUZUMF) = False
                                                        EBom(KUZUMF) = False
                                                        Ebound(KUZUMF) = False
                                                        Eg(KUZUMF) = "爆弾"
                                                        EnemyNum(KUZUMF) = 99
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            ' From 400, KuzuSleep counts down to 1, so the lull
                                            ' lasts 399 frames before the walk starts.
                                            KuzuSleep -= 1
                                        End If
                                        ' At 1, 42 walks right until past 650, swaps its image,
                                        ' then walks back. Reaching exactly x 500 ends the lull.
                                        If KuzuSleep = 1 Then
                                            If KuzuX = False Then
                                                Ex(Hrx) += 1
                                            Else
                                                Ex(Hrx) -= 1
                                            End If
                                            If Ex(Hrx) > 650 Then
                                                KuzuX = True
                                                DX.DeleteGraph(Aka)
                                                Aka = DX.LoadGraph("Aka\1.png")
                                            End If
                                            ' The 42 stands at x 500 when the walk starts. It goes
                                            ' right to 651 and then back to 500, taking 302 frames
                                            ' in all.
                                            If Ex(Hrx) = 500 Then
                                                KuzuX = False
                                                KuzuSleep = Nothing
                                            End If
                                        End If
                                        ' While NTRNum counts down from 400, the image changes by
                                        ' range and KuzuSleep is held at 10, so no attack starts.
                                        ' At 0, NTR ends and EnemyNum 43 slots are removed.
                                        If NTRNum <> Nothing Then
                                            If NTRNum < 400 And NTRNum > 300 Then
                                                DX.DeleteGraph(Aka)
                                                Aka = DX.LoadGraph("Aka\2.png")
                                            End If
                                            If NTRNum < 300 And NTRNum > 250 Then
                                                DX.DeleteGraph(Aka)
                                                Aka = DX.LoadGraph("Aka\8.png")
                                            End If
                                            If NTRNum < 250 And NTRNum > Nothing Then
                                                DX.DeleteGraph(Aka)
                                                Aka = DX.LoadGraph("Aka\7.png")
                                            End If
                                            NTRNum -= 1
                                            ' KuzuSleep is reset to 10 on every NTR frame. After
                                            ' NTR ends it counts down from 10 to 1 in 9 frames
                                            ' before the walk starts.
                                            KuzuSleep = 10
                                            If NTRNum = Nothing Then
                                                NTR = False
                                                For K12345 As Integer = 1 To Hr
                                                    If EnemyNum(K12345) = 43 Then
                                                        EnemyNum(K12345) = Nothing
                                                        Enemy(K12345) = False
                                                        Ex(K12345) = -72824
                                                        Ey(K12345) = -90182
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Case 17
                                    ' Pattern 17 chases Px,Py at 2 px a frame on each axis. The
                                    ' signs match Ex -= Es and Ey += Esy, so each step moves
                                    ' toward the player.
                                    If Ex(Hrx) > Px Then
                                        Es(Hrx) = 2
                                    Else
                                        Es(Hrx) = -2
                                    End If
                                    If Ey(Hrx) > Py Then
                                        Esy(Hrx) = -2
                                    Else
                                        Esy(Hrx) = 2
                                    End If
                                    ' A negative Ey is pushed back to 4. This pattern's EBall have
                                    ' zero speed, so they stay put until hit, touched or swept.
                                    If Ey(Hrx) < Nothing Then
                                        Ey(Hrx) = 4
                                    End If
                                    ' The Ey and Ex of this enemy are drawn at (400, 400) in green
                                    ' on every frame it lives.
                                    DX.DrawString(400, 400, Ey(Hrx) & "," & Ex(Hrx), DX.GetColor(0, 255, 0))
                                    ' On about half of all frames, a still bullet is left where
                                    ' the chaser stands, so it drops a trail.
                                    If Int(Rnd() * 2) = Nothing Then
                                        For RRRT As Integer = 1 To Hr
                                            If EBall(RRRT) = False Then
                                                EBall(RRRT) = True
                                                Ebx(RRRT) = Ex(Hrx)
                                                Eby(RRRT) = Ey(Hrx)
                                                Ebxx(RRRT) = Nothing
                                                Ebyy(RRRT) = Nothing
                                                Est(RRRT) = "腐"
                                                EbBound(RRRT) = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Case 18
                                    ' The same sweep as pattern 4, but it fires every frame with
                                    ' no boss gate.
                                    For RRRT As Integer = 1 To Hr
                                        If EBall(RRRT) = False Then
                                            EBall(RRRT) = True
                                            Ebx(RRRT) = Ex(Hrx)
                                            Eby(RRRT) = Ey(Hrx)
                                            Ebxx(RRRT) = 4
                                            Ebyy(RRRT) = E11Num - 15
                                            Est(RRRT) = EActiveBallName(Hrx)
                                            EbBound(RRRT) = False
                                            If E11Bo = False Then
                                                E11Num += 1
                                            Else
                                                E11Num -= 1
                                            End If
                                            If E11Num >= 25 Then
                                                E11Bo = True
                                            End If
                                            If E11Num <= 5 Then
                                                E11Bo = False
                                            End If

                                            Exit For
                                        End If
                                    Next

                            End Select
                        End If
                        ' Bouncing enemies reverse at y 0 and 480. Each bounce flips the shared
                        ' E23Bo. A 30 also reverses every other 30, so both always move in the
                        ' same direction.
                        If Ebound(Hrx) Then
                            If Ey(Hrx) <= Nothing Or Ey(Hrx) >= 480 Then
                                If E23Bo Then
                                    E23Bo = False
                                Else
                                    E23Bo = True
                                End If
                                If EnemyNum(Hrx) = 30 Then
                                    For Hr30 As Integer = 1 To Hr
                                        If EnemyNum(Hr30) = 30 And Hr30 <> Hrx Then
                                            Esy(Hr30) = -Esy(Hr30)
                                        End If
                                    Next
                                End If
                                Esy(Hrx) = -Esy(Hrx)
                            End If
                        Else
                            ' Non-bouncing enemies are freed outside y -100 to 600, and all
                            ' enemies outside x -200 to 750. A freed 99 also loses its number, so
                            ' the 99 searches stop finding it.
                            If Ey(Hrx) <= -100 Or Ey(Hrx) >= 600 Then
                                Ey(Hrx) = Nothing
                                Ex(Hrx) = Nothing
                                Enemy(Hrx) = False
                                If EnemyNum(Hrx) = 99 Then
                                    EnemyNum(Hrx) = Nothing
                                End If
                            End If
                        End If
                        If Ex(Hrx) <= -200 Or Ex(Hrx) >= 750 Then
                            Ex(Hrx) = Nothing
                            Ey(Hrx) = Nothing
                            Enemy(Hrx) = False
                            If EnemyNum(Hrx) = 99 Then
                                EnemyNum(Hrx) = Nothing
                            End If
                        End If
                    End If

                    If EBall(Hrx) Then
                        ' Bullets are drawn as their Est text in EnemyBallColor, which turns
                        ' random from stage 11.
                        DX.DrawString(Ebx(Hrx), Eby(Hrx), Est(Hrx), EnemyBallColor)
                        Qu(Ebx(Hrx) - 10, Eby(Hrx) - 10, Ebx(Hrx) + 20, Eby(Hrx) + 20)
                        If COM Then
                            If E30X Then
                                If Py < 150 Then
                                    Py = 150
                                End If
                                If Py > 320 Then
                                    Py = 320
                                End If
                            End If

                            ' This escape box matches the bullet contact test below, so under COM
                            ' a bullet never costs HP.
                            Do While Px - 10 <= Ebx(Hrx) And Px + 20 >= Ebx(Hrx) And Py - 10 <= Eby(Hrx) And Py + 20 >= Eby(Hrx) And COM
                                Select Case Int(Rnd() * 4)
                                    Case 0
                                        If Px + 1 < 640 Then
                                            Px += 1
                                        End If
                                    Case 1
                                        If Px - 1 > 0 Then
                                            Px -= 1
                                        End If
                                    Case 2
                                        If Py + 1 < 480 Then
                                            Py += 1
                                        End If
                                    Case 3
                                        If Py - 1 > 0 Then
                                            Py -= 1
                                        End If
                                End Select
                            Loop
                        End If

                        ' An EBall touching Px,Py costs 5 HP and is removed.
                        If Px - 10 <= Ebx(Hrx) And Px + 20 >= Ebx(Hrx) And Py - 10 <= Eby(Hrx) And Py + 20 >= Eby(Hrx) Then
                            HP = HP - 5
                            ' The bullet is freed as soon as it hits. Assigning Nothing parks it
                            ' at 0,0.
                            EBall(Hrx) = False
                            Ebx(Hrx) = Nothing
                            Eby(Hrx) = Nothing
                        End If
                        ' A positive Ebxx moves left, like Es. Bullets are freed outside x -50 to
                        ' 750 and y -50 to 610.
                        Ebx(Hrx) -= Ebxx(Hrx)
                        Eby(Hrx) += Ebyy(Hrx)
                        If Ebx(Hrx) <= -50 Or Eby(Hrx) <= -50 Or Eby(Hrx) >= 610 Or Ebx(Hrx) >= 750 Then
                            EBall(Hrx) = False
                            Ebx(Hrx) = Nothing
                            Eby(Hrx) = Nothing
                        End If
                    End If
                    If EbBound(Hrx) Then
                        ' Bouncing bullets reverse at y 0 and 460.
                        If Eby(Hrx) > 460 Or Eby(Hrx) < Nothing Then
                            Ebyy(Hrx) = -Ebyy(Hrx)
                        End If
                    End If
                    ' For bullet slot Hrx, this pass tests every shot slot, guard slot and
                    ' number-20 slot against it.
                    For Hrxx As Integer = 1 To Hr

                        If Bx(Hrxx) - 10 <= Ebx(Hrx) And Bx(Hrxx) + 20 >= Ebx(Hrx) And By(Hrxx) - 10 <= Eby(Hrx) And By(Hrxx) + 20 >= Eby(Hrx) Then

                            ' A shot cancels a live EBall for 100 points. Nothing is cancelled
                            ' while E18Bo is set, and EBall text "F5" or "(泣 )" is never
                            ' cancelled. Chained comparison reads as (Est = Nothing) = False, so a
                            ' blank Est also blocks it, which stops a cleared slot from being
                            ' counted again.
                            If Est(Hrx) = Nothing = False And E18Bo = False And Est(Hrx) <> "F5" And Est(Hrx) <> "(泣 )" Then
                                If BallPattern <> 2 Then
                                    Bx(Hrxx) = -100
                                    By(Hrxx) = -100
                                    B(Hrxx) = False
                                End If
                                Est(Hrx) = ""
                                Ebx(Hrx) = -500
                                Eby(Hrx) = -500
                                If EBall(Hrx) Then
                                    Score = Score + 100
                                End If
                                EBall(Hrx) = False
                            End If
                        End If
                        ' EnemyNum 16 absorbs EBall in a 130 px wide box, losing 1 Eb each.
                        If EnemyNum(Hrxx) = 16 Then
                            If Ex(Hrxx) - 10 <= Ebx(Hrx) And Ex(Hrxx) + 120 >= Ebx(Hrx) And Ey(Hrxx) - 10 <= Eby(Hrx) And Ey(Hrxx) + 20 >= Eby(Hrx) Then
                                ' The guard is not freed here. Only the shot test removes it, on
                                ' the first hit once its Eb is 0 or below.
                                Eb(Hrxx) -= 1
                                Est(Hrx) = ""
                                Ebx(Hrx) = -500
                                Eby(Hrx) = -500

                                EBall(Hrx) = False
                            End If
                        End If
                        ' EnemyNum 20 wears down other enemies in its box by 1 a frame, removing
                        ' them once Eb goes below 0. It also absorbs EBall. The Happi targeting
                        ' skips 20.
                        If EnemyNum(Hrxx) = 20 And EnemyNum(Hrx) <> 20 Then
                            If Ex(Hrxx) - 10 <= Ex(Hrx) And Ex(Hrxx) + 120 >= Ex(Hrx) And Ey(Hrxx) - 10 <= Ey(Hrx) And Ey(Hrxx) + 20 >= Ey(Hrx) Then
                                Eb(Hrx) -= 1
                                If Eb(Hrx) < Nothing Then
                                    Enemy(Hrx) = False
                                    Ex(Hrx) = -38457
                                    Ey(Hrx) = -12345
                                    Eg(Hrx) = "12343ufi2jmf9b7f8n2uf"
                                End If

                            End If
                        End If
                        If EnemyNum(Hrxx) = 20 Then
                            If Ex(Hrxx) - 10 <= Ebx(Hrx) And Ex(Hrxx) + 120 >= Ebx(Hrx) And Ey(Hrxx) - 10 <= Eby(Hrx) And Ey(Hrxx) + 20 >= Eby(Hrx) Then
                                Est(Hrx) = ""
                                Ebx(Hrx) = -500
                                Eby(Hrx) = -500
                                EBall(Hrx) = False
                            End If
                        End If
                    Next
                Next

                ' HP tints the text and bar from white at 100 toward red. For example, HP 50 gives
                ' (255, 127, 127). The bar runs from x 30 to HP*3, so it is drawn only above HP
                ' 10.
                DX.DrawString(5, 5, "HP", DX.GetColor(255, HP * 2.55, HP * 2.55))
                DX.DrawString(320, 5, "Score:" & Score, DX.GetColor(255, HP * 2.55, HP * 2.55))
                If HP * 3 > 30 Then
                    DX.DrawQuadrangle(30, 5, HP * 3, 5, HP * 3, 20, 30, 20, DX.GetColor(255, HP * 2.55, HP * 2.55), DX.TRUE)
                End If
                If E18Bo Then
                    ' The player is drawn as text at Px,Py and faces left while E18Bo is set.
                    DX.DrawString(Px, Py, "旦_(^o^)=-._", DX.GetColor(255, 0, 0))
                Else
                    DX.DrawString(Px, Py, "_.-=(^o^)_旦", DX.GetColor(255, 0, 0))
                End If

                If MapSs Then
                    If MX <> Nothing Then
                        ' The bar is 100 px for the whole map. For example, MX 300 of 600 fills x
                        ' 30 to 80. It is hidden while MX is 0.
                        DX.DrawQuadrangle(30, 450, ((MX / LastMX) * 100) + 30, 450, ((MX / LastMX) * 100) + 30, 460, 30, 460, DX.GetColor(255, 255, 255), DX.TRUE)
                        DX.DrawQuadrangle(30, 450, 130, 450, 130, 460, 30, 460, DX.GetColor(255, 255, 255), DX.FALSE)
                    End If
                End If

                If FPSon Then
                    DX.DrawString(150, 448, "FPS:" & FPSNum, DX.GetColor(255, 255, 255))

                End If
                If ContBo Then
                    ' Cont shows the continues that are still left.
                    DX.DrawString(250, 448, "復活回数:" & Cont & "回", DX.GetColor(255, 255, 255))

                End If

                ' Slots are taken lowest first, so slot Hr in use means every other slot of that
                ' kind was busy.
                If EBall(Hr) Or B(Hr) Or Enemy(Hr) Then
                    DX.DrawString(320, 240, "!!Sprait Over!!", DX.GetColor(0, 0, 255))
                End If
                ' BallHeat counts down from 255 by one a frame, so an overheat blocks
                ' pattern 1 for 255 frames as the text fades.
                If BallHeat <> Nothing Then
                    DX.DrawString(370, 448, "!オーバーヒート!", DX.GetColor(0, BallHeat, 0))
                End If

                If RePlayPlay = True Then
                    ' Holding S or Down during playback presents only every fifth frame.
                    If ReBo Then
                        If ReBoNum = 4 Then
                            DX.ScreenFlip()
                            ReBoNum = Nothing
                        Else
                            ReBoNum += 1
                        End If
                    Else
                        DX.ScreenFlip()
                    End If
                Else
                    DX.ScreenFlip()
                End If
                If DX.CheckHitKey(DX.KEY_INPUT_ESCAPE) = 1 Then
                    ' The 500 ms wait keeps the Escape press that opened the menu from closing it
                    ' again at once.
                    Thread.Sleep(500)
                    Dim Bl As Boolean = True
                    ' WhatSave is loaded on each Escape press and freed only when the menu closes
                    ' with Escape. Both Enter answers end the program first.
                    Dim WhatSave As Integer = DX.LoadGraph("Aka\WhatSave.png")
                    Do Until False
                        DX.ClearDrawScreen()
                        DX.DrawGraph(0, 0, WhatSave, DX.FALSE)
                        If Bl Then
                            DX.DrawString(270, 300, "●YES" & vbCrLf & "　NO", DX.GetColor(255, 255, 255))
                        Else
                            DX.DrawString(270, 300, "　YES" & vbCrLf & "●NO", DX.GetColor(255, 255, 255))
                        End If
                        DX.ScreenFlip()
                        If DX.ProcessMessage() = -1 Then
                            End
                        End If
                        ' Up selects YES and Down selects NO. The menu polls without any delay.
                        If DX.CheckHitKey(DX.KEY_INPUT_W) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_UP) = 1 Then
                            Bl = True
                        End If
                        If DX.CheckHitKey(DX.KEY_INPUT_S) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_DOWN) = 1 Then
                            Bl = False
                        End If
                        If DX.CheckHitKey(DX.KEY_INPUT_ESCAPE) = 1 Then
                            ' The 1 s pause keeps the Escape that closed the menu from reopening
                            ' it on the next frame.
                            Thread.Sleep(1000)
                            Exit Do
                        End If
                        If DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1 Then
                            ' Both answers end the program. YES stores MX and MAPNUMS as they are
                            ' now, and the resume subtracts one from each.
                            If Bl Then
                                With My.Settings
                                    .MX = MX
                                    .Score = Score
                                    .HP = HP
                                    .MapNum = MAPNUMS
                                    .OKSAVEDATA = True
                                    .PY = Py
                                    .PX = Px
                                    .Save()
                                End With
                                ' Exit Sub leaves Main, which ends the program after the library
                                ' is shut down.
                                DX.DxLib_End()
                                Exit Sub
                            Else
                                DX.DxLib_End()
                                Exit Sub
                            End If
                        End If
                    Loop
                    DX.DeleteGraph(WhatSave)
                End If
                '終了処理
                If DX.ProcessMessage() = -1 Then
                    DX.DxLib_End()
                    Exit Sub
                End If
                '十字キー入力処理
                If Px > 0 Then
                    If StopFlag = False Then
                        ' Bounds are checked before the step, so Px can pass them by up to 4 px.
                        ' For example, Px 1 ends at -4. Holding N or X slows steps from 5 to 3 px.
                        If DX.CheckHitKey(DX.KEY_INPUT_A) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_LEFT) = 1 Then
                            If DX.CheckHitKey(DX.KEY_INPUT_N) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_X) = 1 Then
                                Px -= 3
                            Else
                                Px -= 5
                            End If
                        End If
                    End If
                End If
                ' With Ps 32, a right step is allowed only while Px is below 608, so Px can end at
                ' up to 612.
                If Px < 640 - Ps Then
                    If StopFlag = False Then
                        If DX.CheckHitKey(DX.KEY_INPUT_D) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_RIGHT) = 1 Then
                            If DX.CheckHitKey(DX.KEY_INPUT_N) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_X) = 1 Then
                                Px += 3
                            Else
                                Px += 5
                            End If
                        End If
                    End If
                End If
                ' During playback Py comes from the file, so up and down do not move it. S or Down
                ' sets ReBo instead.
                If RePlayPlay = False Then
                    If Py > 0 Then
                        If StopFlag = False Then
                            If DX.CheckHitKey(DX.KEY_INPUT_W) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_UP) = 1 Then
                                If DX.CheckHitKey(DX.KEY_INPUT_N) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_X) = 1 Then
                                    Py -= 3
                                Else
                                    Py -= 5
                                End If
                            End If
                        End If
                    End If
                End If
                If RePlayPlay = False Then
                    ' A down step is allowed only while Py is below 448, so Py can end at up to
                    ' 452.
                    If Py < 480 - Ps Then
                        If StopFlag = False Then
                            If DX.CheckHitKey(DX.KEY_INPUT_S) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_DOWN) = 1 Then
                                If DX.CheckHitKey(DX.KEY_INPUT_N) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_X) = 1 Then
                                    Py += 3
                                Else
                                    Py += 5
                                End If
                            End If
                        End If
                    End If
                Else
                    If DX.CheckHitKey(DX.KEY_INPUT_S) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_DOWN) = 1 Then
                        ReBo = True
                    Else
                        ReBo = False
                    End If
                End If
                'ウィンドウモード-フルスクリーン
                If DX.CheckHitKey(DX.KEY_INPUT_F12) <> 0 Then
                    If DX.GetWindowModeFlag() = 1 Then
                        DX.ChangeWindowMode(DX.FALSE)
                    Else
                        DX.ChangeWindowMode(DX.TRUE)
                    End If
                    Threading.Thread.Sleep(1000)
                End If
                ' After a continue, HP is pinned to 100 for 2 seconds of Timer, so no hit in that
                ' window counts.
                If StarBo Then
                    HP = 100
                    If Timer - Star >= 2 Then
                        StarBo = False
                    End If
                End If
                ' HP at 3 or less, not 0, ends the life.
                If HP <= 3 Then

                    ' With continues left, the continue menu opens. With none, the Else branch
                    ' goes straight to the game-over screen.
                    If Cont > Nothing Then
                        Dim ContYes As Boolean = True
                        DX.ClearDrawScreen()
                        Threading.Thread.Sleep(1000)
                        Dim ContinueGraph As Integer = DX.LoadGraph("Aka\Continue.png")
                        Do Until False
                            DX.ClearDrawScreen()
                            DX.DrawGraph(0, 0, ContinueGraph, DX.FALSE)
                            ' The count shown is taken before this continue is spent.
                            DX.DrawString(260, 180, "残り" & Cont & "回", DX.GetColor(255, 255, 255))
                            If ContYes Then
                                DX.DrawString(270, 300, "●YES" & vbCrLf & "　NO", DX.GetColor(255, 255, 255))
                            Else
                                DX.DrawString(270, 300, "　YES" & vbCrLf & "●NO", DX.GetColor(255, 255, 255))
                            End If
                            DX.ScreenFlip()
                            If DX.CheckHitKey(DX.KEY_INPUT_W) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_UP) = 1 Then
                                ContYes = True
                            End If
                            If DX.CheckHitKey(DX.KEY_INPUT_S) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_DOWN) = 1 Then
                                ContYes = False
                            End If
                            '終了処理
                            If DX.ProcessMessage() = -1 Then
                                DX.DxLib_End()
                                Exit Sub
                            End If
                            ' During playback a continue is taken at once, with no menu input.
                            If RePlayPlay Then
                                Cont -= 1
                                HP = 100
                                StarBo = True
                                Star = Timer
                                Exit Do
                            End If
                            If DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1 Then
                                If ContYes Then
                                    ' A continue refills HP and starts the 2 s window in which HP
                                    ' is pinned. The stage, score, enemies and bullets stay as
                                    ' they were.
                                    Cont -= 1
                                    HP = 100
                                    StarBo = True
                                    Star = Timer
                                    Exit Do
                                Else
                                    DX.DeleteGraph(ContinueGraph)
                                    Threading.Thread.Sleep(500)
                                    DX.ClearDrawScreen()
                                    DX.DrawGraph(0, 0, DX.LoadGraph("Aka\gameover.png"), DX.FALSE)
                                    DX.ScreenFlip()
                                    Do Until False
                                        If DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1 Then
                                            ' Enter restarts through start. Closing the window
                                            ' leaves the wait loop and ends the program.
                                            Thread.Sleep(500)
                                            GoTo start
                                        End If
                                        If DX.ProcessMessage() = -1 Then
                                            ' Closing the window leaves this wait, and the library
                                            ' is then shut down before Main returns.
                                            Exit Do
                                        End If
                                    Loop
                                    DX.DxLib_End()
                                    Exit Sub
                                End If
                            End If
                        Loop
                        DX.DeleteGraph(ContinueGraph)
                    Else
                        ' With no continues left, game over goes straight to the same
                        ' Enter-or-close wait that choosing NO leads to.
                        DX.ClearDrawScreen()
                        DX.DrawGraph(0, 0, DX.LoadGraph("Aka\gameover.png"), DX.FALSE)
                        DX.ScreenFlip()
                        Do Until False
                            If DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1 Then
                                Thread.Sleep(500)
                                GoTo start
                            End If
                            If DX.ProcessMessage() = -1 Then
                                Exit Do
                            End If
                        Loop
                        DX.DxLib_End()
                        Exit Sub
                    End If
                End If

                If BossFlag = False Then
                    If StopFlag = False Then
                        ' Firing is blocked while BossFlag or StopFlag is set. It is triggered by
                        ' Z or Space, by BallActive (F8 or COM) or by the replay flag. ReplayBall
                        ' is written as -1 when firing and 0 otherwise, which reads back as True
                        ' and False.
                        If DX.CheckHitKey(DX.KEY_INPUT_Z) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_SPACE) = 1 Or BallActive = True Or RePlayPlayBall = True Then
                            ReplayBall = -1
                            ' Bs is the cooldown. A shot sets it to BallSleep, and each frame counts it
                            ' down. For example, pattern 0 fires once every 12 frames.
                            If Bs <= Nothing Then
                                ' Happi mode tries 10 shots per frame, each taking the first free
                                ' B slot.
                                If Happi = True Then
                                    HappiX = 10
                                Else
                                    HappiX = 1
                                End If
                                ' In Happi mode, each of the 10 tries takes its own free slot,
                                ' because the inner search exits after filling one.
                                For HappiM123 As Integer = 1 To HappiX
                                    ' In pattern 1 each shot costs 5 BallSpeedHeat, and the frame loop
                                    ' restores 1 a frame up to 100. At one shot per 4 frames the
                                    ' net loss is 1 per shot, so about 400 frames of held fire
                                    ' overheat it.
                                    If BallPattern = 1 And BallHeat = Nothing Then
                                        ' Going below 0 does not block the shot that crossed it.
                                        ' The next try that finds a negative value starts the
                                        ' overheat.
                                        If BallSpeedHeat < Nothing Then
                                            BallHeat = 255
                                            Continue For
                                        End If
                                        BallSpeedHeat -= 5
                                    End If
                                    ' This test does not depend on the pattern. Switching pattern
                                    ' during an overheat therefore does not restore fire until
                                    ' BallHeat is back to 0.
                                    If BallHeat > Nothing Then
                                        Continue For
                                    End If
                                    For Hrx As Integer = 1 To Hr
                                        If B(Hrx) = False Then
                                            If BallPattern <> 1 Then
                                                ' Patterns 0 and 2 play the shot sound. Pattern 1
                                                ' plays none.
                                                DX.PlaySoundDX("BGM\be.wav", DX.DX_PLAYTYPE_BACK)
                                            End If
                                            ' Bs counts down in the same frame it is set, so a
                                            ' shot fires every BallSleep frames, for example every
                                            ' 12 for pattern 0. In Happi mode, BallSleep is 0, so
                                            ' fire repeats every frame.
                                            Bs = BallSleep
                                            If E18Bo Then
                                                ' Shots start at Px+100 normally, or at Px-10 while
                                                ' E18Bo is set.
                                                Bx(Hrx) = Px - 10
                                            Else
                                                Bx(Hrx) = Px + 100
                                            End If
                                            By(Hrx) = Py
                                            B(Hrx) = True
                                            ' A Happi shot aims at a random live enemy first, then
                                            ' at a random live bullet. It is dropped if neither is
                                            ' found.
                                            If Happi Then
                                                HappiBo = False
                                                For HappiIR As Integer = 1 To 5000

                                                    HappiNum = Int(Rnd() * (Hr - 1)) + 1
                                                    If EnemyNum(HappiNum) <> 20 And Enemy(HappiNum) Then
                                                        Bhappi(Hrx) = HappiNum
                                                        BhappiBo(Hrx) = False
                                                        HappiBo = True
                                                        Exit For
                                                    End If
                                                Next
                                                If HappiBo = False Then
                                                    For HappiIR As Integer = 1 To 5000
                                                        HappiNum = Int(Rnd() * (Hr - 1)) + 1
                                                        If EBall(HappiNum) Then
                                                            Bhappi(Hrx) = HappiNum
                                                            BhappiBo(Hrx) = True
                                                            HappiBo = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                                If HappiBo = False Then
                                                    B(Hrx) = False
                                                End If
                                            End If
                                            Exit For


                                        End If

                                    Next
                                Next
                            End If
                        Else
                            ' ReplayBall 0 means the next replay line records no fire.
                            ReplayBall = Nothing
                        End If
                    End If
                End If


                ' These counters run after firing in every frame. Both go back to 0 over time and
                ' stop there.
                If BallHeat > Nothing Then BallHeat -= 1
                If Bs > Nothing Then Bs -= 1
                ' BallSpeedHeat refills by one a frame up to 100. Happi mode later sets it to 255
                ' in the same frame.
                If BallSpeedHeat < 100 Then
                    BallSpeedHeat += 1
                End If
                ' Both this block and the next count BallChangeSleep down, so the 50 set on a
                ' switch clears in 25 frames. Pattern stays within 0 to 2, and switching clears
                ' live B slots.
                If BallChangeSleep = Nothing Then
                    If DX.CheckHitKey(DX.KEY_INPUT_I) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_R) = 1 Then
                        If BallPattern <> Nothing Then
                            BallPattern -= 1
                            Select Case BallPattern
                                Case 0
                                    BallOuch = 3
                                    BallSleep = 12
                                Case 1
                                    BallOuch = 1
                                    BallSleep = 4
                                Case 2
                                    BallOuch = 12
                                    BallSleep = 48
                            End Select
                            BallChangeSleep = 50
                            For Hrx As Integer = 1 To Hr
                                If B(Hrx) Then
                                    B(Hrx) = False
                                    Bx(Hrx) = -8327
                                    By(Hrx) = -8327
                                End If
                            Next
                        End If
                    End If
                Else
                    BallChangeSleep -= 1
                End If
                If BallChangeSleep = Nothing Then
                    If DX.CheckHitKey(DX.KEY_INPUT_K) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_F) = 1 Then
                        ' K or F raises the pattern, stopping at 2.
                        If BallPattern <> 2 Then
                            BallPattern += 1
                            Select Case BallPattern
                                Case 0
                                    BallOuch = 3
                                    BallSleep = 12
                                Case 1
                                    BallOuch = 1
                                    BallSleep = 4
                                Case 2
                                    BallOuch = 12
                                    BallSleep = 48
                            End Select
                            BallChangeSleep = 50
                            For Hrx As Integer = 1 To Hr
                                If B(Hrx) Then
                                    B(Hrx) = False
                                    Bx(Hrx) = -8327
                                    By(Hrx) = -8327
                                End If
                            Next
                        End If
                    End If
                Else
                    BallChangeSleep -= 1
                End If
                ' Happi mode overrides the pattern every frame: pattern 1 with 12 damage, no
                ' cooldown and heat refilled to 255, so it never overheats. Stage 10 uses pattern
                ' 2 at 144.
                If Happi Then
                    BallPattern = 1
                    BallOuch = 12
                    BallSleep = Nothing
                    BallSpeedHeat = 255
                    If MAPNUMS = 10 Then
                        BallPattern = 2
                        BallOuch = 144
                    End If
                End If
                ' F8 toggles auto-fire, with a 100 ms wait against one press toggling several
                ' times.
                If DX.CheckHitKey(DX.KEY_INPUT_F8) = 1 Then
                    If BallActive Then
                        BallActive = False
                    Else
                        BallActive = True
                    End If
                    Thread.Sleep(100)
                End If

                ' Set by a MAPRELOAD replay line. The outer loop then advances MAPNUMS by one and
                ' reloads the map.
                If MapReload Then
                    ' MapReload is cleared before the loop is left, so the next stage does not end
                    ' on its first frame.
                    MapReload = False
                    Exit Do
                End If
                ' F3 opens the command prompt. Command shows only a message for text without its
                ' DEBUG? prefix, including an empty entry from Cancel.
                If DX.CheckHitKey(DX.KEY_INPUT_F3) = 1 Then
                    ' The input box is modal, so the frame loop stops while it is open.
                    Command(InputBox("＼(^o^)／", , , -1, -1))
                End If
            Loop
        Loop
    End Sub
End Module
