' Parses typed text commands that take effect only when prefixed with DEBUG?. They change the
' module's shared state, such as HP, Cont, Scroll and the per-slot arrays, and the MAPNUM= and
' MAPRELOAD commands are also appended to the replay file under Data. Also provides a Rnd
' replacement drawn from RandomSeed, the application base path used to locate the Data files, and
' a blocking screen that redraws CS.dat as a scrollable table until Return is pressed.
Imports DxLibDLL

Partial Module Main

    ''' <summary>
    ''' Each check below runs independently on the stripped text, so a string acts on every command
    ''' whose exact text or prefix it fits. For example, DEBUG?HP=50 becomes HP=50, which sets HP
    ''' from the suffix 50 through implicit conversion; a non-numeric suffix fails that conversion.
    ''' </summary>
    Private Sub Command(C As String)
        ' Text without the DEBUG? prefix only shows a message box and changes nothing.
        If Left(C, 6) = "DEBUG?" Then
            ' Removes the six-character prefix; DEBUG? on its own leaves an empty string that
            ' matches no command.
            C = Right(C, Len(C) - 6)
        Else
            MsgBox("／(^o^)＼もっと試してみてね!(草)")
            Exit Sub
        End If
        ' GAMECLEAR zeroes HP and Cont after the message and touches nothing else here.
        If C = "GAMECLEAR" Then
            MsgBox("ゲームクリア" & vbCrLf & "楽しかった?ねえ楽しかった?")
            HP = 0
            Cont = 0
        End If
        If Left(C, 3) = "MX=" Then
            MX = Right(C, Len(C) - 3)
        End If
        ' Only MAPNUM= and MAPRELOAD are recorded. The writer opens in append mode (second
        ' argument True), so each use adds one line holding the stripped command text.
        If Left(C, 7) = "MAPNUM=" Then
            MAPNUMS = Right(C, Len(C) - 7)
            Using file As System.IO.StreamWriter = New System.IO.StreamWriter(AppPath() & "Data\" & ReplayFile, True)
                file.WriteLine(C)
            End Using
        End If
        ' Resets slots 1 through Hr, leaving index 0 untouched. Positions get negative random
        ' values, e.g. Rnd returning 0.5 gives Bx = -Int(17283.5) = -17283.
        If C = "ALLCLEAR" Then
            For i = 1 To Hr
                B(i) = False
                Bx(i) = -Int(Rnd() * 34567)
                By(i) = -Int(Rnd() * 12345)
                Enemy(i) = False
                EnemyNum(i) = -Int(Rnd() * 100)
                Ex(i) = -Int(Rnd() * 12345)
                Ey(i) = -Int(Rnd() * 12345)
                Eb(i) = 0
                Eh(i) = 0
                EScore(i) = 0
                Eg(i) = "XBIEC"
                Es(i) = 0
                Esy(i) = 0
                Ebound(i) = False
                EActiveBall(i) = False
                EActiveBallName(i) = ""
                EActiveBallNum(i) = 0
                EBall(i) = False
                Ebx(i) = -1.234457E+06
                Eby(i) = -1.234529E+06
                Est(i) = ""
                Ebxx(i) = 0
                Ebyy(i) = 0
                EbBound(i) = False
                EBom(i) = False
                EBomCoundDown(i) = 0
            Next
        End If
        If C = "SCROOLON" Then
            Scroll = True
        End If
        If Left(C, 3) = "HP=" Then
            HP = Right(C, Len(C) - 3)
        End If
        If C = "MAPRELOAD" Then
            MapReload = True
            Using file As System.IO.StreamWriter = New System.IO.StreamWriter(AppPath() & "Data\" & ReplayFile, True)
                file.WriteLine(C)
            End Using
        End If
        If C = "CONT+" Then
            Cont = Cont + 1
        End If
        If C = "HPFLAG" Then
            HpFlag = True
        End If
        If Left(C, 5) = "CONT=" Then
            Cont = Right(C, Len(C) - 5)
        End If
        If C = "COM" Then
            ' Each COM command toggles it.
            COM = Not COM
        End If
        If C = "HAPPI" Then
            Happi = Not Happi
        End If
        ' Sets Hr and resizes each listed array to the new upper bound, keeping existing elements.
        ' Growing adds default-valued slots and shrinking drops the highest indices; every ReDim
        ' re-parses the same suffix.
        If Left(C, 3) = "HR=" Then
            Hr = Right(C, Len(C) - 3)
            ReDim Preserve B(Right(C, Len(C) - 3))
            ReDim Preserve Bhappi(Right(C, Len(C) - 3))
            ReDim Preserve BhappiBo(Right(C, Len(C) - 3))
            ReDim Preserve Bx(Right(C, Len(C) - 3))
            ReDim Preserve By(Right(C, Len(C) - 3))
            ReDim Preserve Enemy(Right(C, Len(C) - 3))
            ReDim Preserve EnemyNum(Right(C, Len(C) - 3))
            ReDim Preserve Ex(Right(C, Len(C) - 3))
            ReDim Preserve Ey(Right(C, Len(C) - 3))
            ReDim Preserve Eb(Right(C, Len(C) - 3))
            ReDim Preserve Eh(Right(C, Len(C) - 3))
            ReDim Preserve EScore(Right(C, Len(C) - 3))
            ReDim Preserve Eg(Right(C, Len(C) - 3))
            ReDim Preserve Es(Right(C, Len(C) - 3))
            ReDim Preserve Esy(Right(C, Len(C) - 3))
            ReDim Preserve Ebound(Right(C, Len(C) - 3))
            ReDim Preserve EActiveBall(Right(C, Len(C) - 3))
            ReDim Preserve EActiveBallName(Right(C, Len(C) - 3))
            ReDim Preserve EActiveBallNum(Right(C, Len(C) - 3))
            ReDim Preserve EBall(Right(C, Len(C) - 3))
            ReDim Preserve Ebx(Right(C, Len(C) - 3))
            ReDim Preserve Eby(Right(C, Len(C) - 3))
            ReDim Preserve Est(Right(C, Len(C) - 3))
            ReDim Preserve Ebxx(Right(C, Len(C) - 3))
            ReDim Preserve Ebyy(Right(C, Len(C) - 3))
            ReDim Preserve EbBound(Right(C, Len(C) - 3))
            ReDim Preserve EBom(Right(C, Len(C) - 3))
            ReDim Preserve EBomCoundDown(Right(C, Len(C) - 3))
            ReDim Preserve E25Num(Right(C, Len(C) - 3))
            ReDim Preserve E25NumSL(Right(C, Len(C) - 3))
            ReDim Preserve E35Num(Right(C, Len(C) - 3))
            ReDim Preserve E36Num(Right(C, Len(C) - 3))
            ReDim Preserve E36Num2(Right(C, Len(C) - 3))
            ReDim Preserve HPup(Right(C, Len(C) - 3))
            ReDim Preserve HPupX(Right(C, Len(C) - 3))
            ReDim Preserve HPupY(Right(C, Len(C) - 3))
        End If
    End Sub
    ''' <summary>
    ''' Inside this module, calls to Rnd resolve here, so random values come from RandomSeed;
    ''' NextDouble yields a value in [0, 1).
    ''' </summary>
    Private Function Rnd() As Single
        Return RandomSeed.NextDouble
    End Function
    Private Function AppPath() As String
        Return System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase
    End Function
    ''' <summary>
    ''' Loops until Return is pressed or the window closes, redrawing the whole table each pass.
    ''' </summary>
    Private Sub ClearDataShow()
        DX.ClearDrawScreen()
        DX.ScreenFlip()
        ' Gives a held key time to be released before the loop begins checking Return.
        System.Threading.Thread.Sleep(500)
        Dim C As String
        Dim p As Integer = 0
        Dim data As String()
        Dim AddXY As Integer
        Do
            DX.ClearDrawScreen()
            p = 0
            ' The file is reopened on every pass, so the table always reflects its current
            ' contents. Each line needs at least five comma-separated fields; fields 0, 4, 2/3 and
            ' 1 fill the columns at x 19, 150, 350 and 470.
            Using Date行 = New IO.StreamReader(AppPath() & "Data\CS.dat")
                C = Date行.ReadLine
                Do While C <> Nothing
                    data = C.Split(",")
                    p = p + 1
                    ' Row p is drawn at y = p*19 + 19 + AddXY, so with no scrolling the first
                    ' record sits at 38, one row below the header at 19.
                    DX.DrawString(19, p * 19 + 19 + AddXY, data(0), DX.GetColor(255, 255, 255))
                    DX.DrawString(150, p * 19 + 19 + AddXY, data(4), DX.GetColor(255, 255, 255))
                    DX.DrawString(350, p * 19 + 19 + AddXY, data(2) & "/" & data(3), DX.GetColor(255, 255, 255))
                    DX.DrawString(470, p * 19 + 19 + AddXY, data(1), DX.GetColor(255, 255, 255))
                    C = Date行.ReadLine
                Loop
            End Using
            ' Drawn after the rows so the black band covers any row scrolled under the header.
            DX.DrawBox(0, 0, 640, 40, DX.GetColor(0, 0, 0), DX.TRUE)
            DX.DrawString(19, 19, "プレイヤー名", DX.GetColor(255, 255, 255))
            DX.DrawString(150, 19, "プレイ時間", DX.GetColor(255, 255, 255))
            DX.DrawString(350, 19, "復活回数", DX.GetColor(255, 255, 255))
            DX.DrawString(470, 19, "スコア", DX.GetColor(255, 255, 255))

            DX.ScreenFlip()
            If DX.CheckHitKey(DX.KEY_INPUT_RETURN) = 1 Then
                DX.ClearDrawScreen()
                DX.ScreenFlip()
                System.Threading.Thread.Sleep(500)
                Exit Do
            End If
            ' Up increases AddXY and moves rows down, while Down decreases it. Holding Space makes
            ' each step 5 pixels per pass instead of 1, and no bound is applied in either
            ' direction.
            If DX.CheckHitKey(DX.KEY_INPUT_W) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_UP) = 1 Then
                If DX.CheckHitKey(DX.KEY_INPUT_SPACE) = 1 Then
                    AddXY = AddXY + 5
                Else
                    AddXY = AddXY + 1
                End If
            End If
            If DX.CheckHitKey(DX.KEY_INPUT_S) = 1 Or DX.CheckHitKey(DX.KEY_INPUT_DOWN) = 1 Then
                If DX.CheckHitKey(DX.KEY_INPUT_SPACE) = 1 Then
                    AddXY = AddXY - 5
                Else
                    AddXY = AddXY - 1
                End If
            End If
            ' A result of -1 means the window is closing, so DX Library is shut down and the
            ' process exits.
            If DX.ProcessMessage = -1 Then
                DX.DxLib_End()
                End
            End If
        Loop
    End Sub
End Module
