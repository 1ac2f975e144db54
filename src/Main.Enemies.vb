Imports DxLibDLL.DX
Partial Module Main
    '敵のステータス配列---------------------------------
    '敵の弾のステータス配列-----------------------------
    Private Sub SelectEnemy(i As Long, x As Long)
        ' SelectEnemy is called by the column spawn in the frame loop, after that code has already
        ' set Enemy, Ex and Ey for the slot. The resets here give every case the same defaults: no
        ' firing pattern, no vertical bounce, no bomb, and EBomCoundDown at -10. A case that
        ' leaves one of these alone keeps the default. A case that writes Ex or Ey replaces the
        ' spawn position taken from the map.
        Enemy(i) = True
        EActiveBall(i) = False
        Ebound(i) = False
        EBom(i) = False
        EBomCoundDown(i) = -10
        Select Case x
            Case 1
                ' Each case writes a fixed set of per-slot values. Each frame, the frame loop
                ' moves the slot by Ex -= Es and Ey += Esy. It lowers Eb on a shot hit, frees the
                ' enemy once Eb is 0 or less, and then adds EScore to Score. For example, this
                ' case, with Eb 1, falls to one hit of any pattern.
                Eb(i) = 1
                Eg(i) = "＼(^o^)／"
                Eh(i) = 20
                Es(i) = 5
                Esy(i) = 0
                EScore(i) = 100
                Ebound(i) = False
            Case 2
                Eb(i) = 3
                Eg(i) = "ｷﾀ━━━━(ﾟ∀ﾟ)━━━━!!"
                Eh(i) = 54
                Es(i) = 12
                Esy(i) = 0
                EScore(i) = 500
                Ebound(i) = False
            Case 3
                Eb(i) = 10
                Eg(i) = ""
                Eh(i) = 32
                Es(i) = 1
                Esy(i) = 0
                EScore(i) = 99
                Ebound(i) = False
            ' With Ebound set and Esy 3, this enemy moves down 3 px a frame. The frame loop
            ' reverses it at y 0 and 480 instead of freeing it, and every reversal also flips the
            ' shared E23Bo.
            Case 4
                Eb(i) = 3
                Eg(i) = "(∩´∀｀)∩ﾜｰｲ"
                Eh(i) = 28
                Es(i) = 4
                Esy(i) = 3
                EScore(i) = 600
                Ebound(i) = True
            Case 5
                Eb(i) = 3
                Eg(i) = "｡･ﾟ･(ﾉД`)･ﾟ･｡"
                Eh(i) = 28
                Es(i) = 7
                Esy(i) = 0
                EScore(i) = 100
                ' One bullet starts from the spawn point in the lowest free EBall slot. Ebxx 9
                ' carries it 9 px left each frame, because the frame loop subtracts Ebxx from Ebx.
                ' If every slot is busy, the enemy spawns without a bullet.
                For j = 1 To Hr '敵の弾を発射
                    If EBall(j) = False Then
                        EBall(j) = True
                        Ebx(j) = Ex(i) : Eby(j) = Ey(i)
                        Ebxx(j) = 9 : Ebyy(j) = 0
                        Est(j) = "(泣)"
                        Exit For
                    End If
                Next
            Case 6
                Eb(i) = 1
                Eg(i) = "щ(ﾟдﾟщ)ｶﾓｰﾝ"
                Eh(i) = 32
                ' A negative Es moves right. Starting at x -50, off the left edge, at 1 px a
                ' frame, this enemy takes 800 frames to reach x 750, where the frame loop frees
                ' it.
                Es(i) = -1 : Esy(i) = 0
                Ex(i) = -50
                EScore(i) = 300
                Ebound(i) = False
            Case 7
                Eb(i) = 2
                Eg(i) = "(´∀｀∩)↑age↑" '姉ちゃん
                Eh(i) = 45
                ' Esy -3 carries it up 3 px a frame from y 479, the bottom row. It does not
                ' bounce, so it is freed once Ey reaches -100, after 193 frames. Int(Rnd * 640) +
                ' 1 gives an x from 1 to 640.
                Es(i) = 0 : Esy(i) = -3
                Ey(i) = 479
                Ex(i) = Int(Rnd * 640) + 1
                EScore(i) = 300
                Ebound(i) = False
            Case 8
                Eb(i) = 2
                Eg(i) = "m(_  _)m"  '謝罪
                Eh(i) = 25
                ' This enemy falls 3 px a frame from y 1. It is freed at y 600, after 200 frames.
                Es(i) = 0 : Esy(i) = 3
                Ey(i) = 1
                Ex(i) = Int(Rnd * 640) + 1
                EScore(i) = 400
                Ebound(i) = False
            Case 9
                EScore(i) = 5000
                Eb(i) = 40
                Eg(i) = "俺、山田太郎（｀ェ´）ﾋﾟｬｰ"
                Eh(i) = 60
                Es(i) = 5 : Esy(i) = 0
                Ebound(i) = True
                For j = 1 To Hr '敵の弾を発射
                    If EBall(j) = False Then
                        EBall(j) = True
                        Ebx(j) = Ex(i) : Eby(j) = Ey(i)
                        ' Int(Rnd * 3) - 1 gives -1, 0 or 1 on each axis. The bullet can therefore
                        ' also start with both speeds at 0 and stay where it was fired until a
                        ' shot, contact or sweep removes it.
                        Ebxx(j) = Int(Rnd * 3) - 1 : Ebyy(j) = Int(Rnd * 3) - 1
                        Est(j) = "ﾋﾟｬｰ"
                        EActiveBallName(i) = "ﾋﾟｬｰ"
                        EActiveBall(i) = True
                        EActiveBallNum(i) = 1
                        Exit For
                    End If
                Next
            Case 10
                EScore(i) = 500 'ファンネル
                Eb(i) = 5
                Eg(i) = "ε━┳(｀Θ´*)ｳﾃｳﾃｰ!!"
                Eh(i) = 40
                Es(i) = 2 : Esy(i) = 0
                Ebound(i) = True
                EActiveBallName(i) = "F5"
                EActiveBall(i) = True
                EActiveBallNum(i) = 2
            Case 11
                Ex(i) = 700
                EScore(i) = 30000
                Eb(i) = 100
                ' EbS holds the starting Eb of the current boss. The frame loop scales the boss
                ' bar by Eb / EbS, so the bar is the full 190 px wide at spawn and shrinks as hits
                ' land. Each boss case sets EbS before the bar is first drawn.
                EbS = Eb(i)
                Eg(i) = "           ∧__∧" & vbNewLine & "  !!ｶﾞｶﾞｶｯ(・- ・)-┐" & vbNewLine & "├从_＿＿┏○┓  ＼┤" & vbNewLine & "=<(∴)))三((┏┓つ◇" & vbNewLine & "⌒Ｙ￣￣￣厂≡≡≡-┘"
                Eh(i) = 80
                ' With Esy 1, the entrance step of 11 in the frame loop adds -Esy, and the general
                ' move then adds Esy. The boss therefore holds its height for the 300 frames it
                ' takes to slide from x 700 to 400. Only after that does it drift 1 px a frame
                ' vertically, reversing at the edges.
                Es(i) = 0 : Esy(i) = 1
                Ebound(i) = True
                EActiveBallName(i) = "F5"
                EActiveBall(i) = True
                EActiveBallNum(i) = 3
                ' Scroll False stops column spawning until the 11 death cleanup turns it back on.
                ' E11Num and E11Bo restart the shared sweep of patterns 3 to 5 from its low end,
                ' and E11Sco -1000 marks the death countdown as idle.
                Scroll = False
                E11Num = 0 '秒
                E11Bo = False
                E11Sco = -1000
            Case 12
                EScore(i) = 500 'ファンネル
                Eb(i) = 5
                Eg(i) = "ε─┬┓( ■_■-)"
                Eh(i) = 30
                Es(i) = 5 : Esy(i) = 0
                Ebound(i) = True
                EActiveBallName(i) = "F5"
                EActiveBall(i) = True
                EActiveBallNum(i) = 2
            Case 13
                Ex(i) = 700
                EScore(i) = 50000
                Eb(i) = 150
                EbS = Eb(i)
                Eg(i) = "           ∧__∧" & vbNewLine & "  ﾞﾄﾞﾄﾄﾞ!!(・_・#)-┐" & vbNewLine & "├从_＿＿┏○┓  ＼┤" & vbNewLine & "=<(∴)))三((┏┓つ◇" & vbNewLine & "⌒Ｙ￣￣￣厂≡≡≡-┘"
                Eh(i) = 80
                Es(i) = 0 : Esy(i) = 1
                Ebound(i) = True
                EActiveBallName(i) = "F5"
                EActiveBall(i) = True
                EActiveBallNum(i) = 4
                Scroll = False
                E11Num = 0 '秒
                E11Bo = False
                E11Sco = -1000
            Case 14
                Ex(i) = 700
                EScore(i) = 50000
                Eb(i) = 200
                EbS = Eb(i)
                Eg(i) = "           ∧__∧" & vbNewLine & "  ﾊﾞﾊﾞﾊﾞ!!(ﾟДﾟ#)--┐" & vbNewLine & "├从_＿＿┏○┓  ＼┤" & vbNewLine & "=<(∴)))三((┏┓つ##" & vbNewLine & "⌒Ｙ￣￣￣厂≡≡≡-┘"
                Eh(i) = 80
                Es(i) = 0 : Esy(i) = 3
                Ebound(i) = True
                EActiveBallName(i) = "F5"
                EActiveBall(i) = True
                EActiveBallNum(i) = 5
                Scroll = False
                E11Num = 0 '秒
                E11Bo = False
                E11Sco = -1000
            Case 15
                ' j starts one below -4 and is raised before each use. The ten bullets therefore
                ' leave 6 px left a frame with vertical speeds from -4 to 5. The slot is then
                ' switched off and the Sub is left early, so EnemyNum keeps its earlier value and
                ' Eh is not scaled below.
                Dim j As Long = -5
                For m = 1 To 10
                    j += 1
                    For k = 1 To Hr
                        If EBall(k) = False Then
                            EBall(k) = True
                            Ebx(k) = Ex(i) : Eby(k) = Ey(i)
                            Ebxx(k) = 6 : Ebyy(k) = j
                            Est(k) = "cookie"
                            EActiveBallName(i) = "cookie"
                            EActiveBall(i) = True
                            EActiveBallNum(i) = 1
                            Exit For
                        End If
                    Next
                Next
                Enemy(i) = False '事実上即死亡
                Exit Sub
            Case 16
                EScore(i) = 1000 'ガード
                Eb(i) = 40
                Eg(i) = "┣o(･ω･｡)ｶﾞｰﾄﾞ!!"
                Eh(i) = 30
                Es(i) = 5 : Esy(i) = 0
            Case 17
                EScore(i) = 200 '爆弾　
                Eb(i) = 5
                Eg(i) = "└(゜ω。)┐"
                Eh(i) = 30
                Es(i) = 5 : Esy(i) = 0
                Ebound(i) = True
                EBom(i) = True
                EBomCoundDown(i) = 50
            Case 18
                Ex(i) = -199
                EScore(i) = 70000
                Eb(i) = 200
                EbS = Eb(i)
                Eg(i) = "　　 ∩＿＿＿∩" & vbNewLine &
                    "　　 |ノ　　　　ヽ" & vbNewLine &
                    "　　/　　●　　● |　クマ──！！" & vbNewLine &
                    "　 |　　　( _●_)　ミ" & vbNewLine &
                    "　彡､　　　|∪|　　､｀＼" & vbNewLine &
                    "/　＿＿　  ヽノ  /´>　 )" & vbNewLine &
                    "(＿＿＿）　　　 /　(_／" & vbNewLine &
                    "　|　　　　　　/" & vbNewLine &
                    "　|　　／ ＼　＼" & vbNewLine &
                    "　|　/　　　)　 )" & vbNewLine &
                    "　∪　　　 （　 ＼" & vbNewLine &
                    "　　　　　　 ＼＿) "
                Eh(i) = 80
                Es(i) = 0 : Esy(i) = 3
                Ebound(i) = True
                EActiveBallName(i) = ""
                EActiveBall(i) = True
                EActiveBallNum(i) = 6
                Scroll = False
                E18Bo = False
                E18Sco = -1000
                ' While BomFlag is set, the case-17 bomb burst no longer multiplies the speed of
                ' live enemies. The 18 cleanup in the frame loop clears it again. E18Bo True turns
                ' the player sprite and all shots to face and travel left.
                BomFlag = True
                E18Bo = True
                For j = 1 To 7
                    ' Seven guards are placed straight into free slots at x 400 and y 20 to 140,
                    ' without calling SelectEnemy. That is why Eh is written as 30 * 4 here and
                    ' EnemyNum is set to 16 by hand, which brings them under the frame loop's
                    ' number-16 rule. With Es 0 and Ebound set, they stay at x 400 and bounce
                    ' vertically at 3 px a frame.
                    For k = 1 To Hr
                        If Enemy(k) = False Then
                            EScore(k) = 1000 'ガード
                            EActiveBall(k) = False
                            Ebound(k) = True
                            EBom(k) = False
                            EBomCoundDown(k) = -10
                            Eb(k) = 40
                            Eg(k) = "┣o(･ω･｡)ｶﾞｰﾄﾞ!!"
                            Eh(k) = 30 * 4
                            Es(k) = 0 : Esy(k) = 3
                            Ex(k) = 400 : Ey(k) = j * 20
                            Enemy(k) = True
                            EnemyNum(k) = 16
                            Exit For
                        End If
                    Next
                Next
            Case 19
                EScore(i) = 1000 'ガード
                Eb(i) = 40
                Eg(i) = "マモル君(。･ω･)o┫"
                Eh(i) = 30
                Es(i) = -2 : Esy(i) = 0
                Ex(i) = -50
            Case 20 '隕　石
                EScore(i) = 0
                ' Eb 10000 and EScore 0 mean that at 3 per pattern-0 hit this enemy needs 3334
                ' hits and gives no score. The frame loop lets number 20 wear down other enemies
                ' and absorb bullets in its box, and Happi targeting never picks it.
                Eb(i) = 10000
                Eg(i) = "■■■■■■■■■■"
                Eh(i) = 100
                Es(i) = 10
                Esy(i) = 0
            Case 21
                EScore(i) = 0
                Eb(i) = 93333333
                Eg(i) = "(*´─┐｀*)"
                Eh(i) = 50
                Es(i) = 1
                Esy(i) = 0
            Case 22
                ' Every live enemy's Es and every live EBall's Ebxx is multiplied by 10. For
                ' example, an Es of 5 becomes 50 px a frame. This slot is then switched off and
                ' the Sub is left early, so its EnemyNum keeps the earlier value.
                For j = 1 To Hr
                    If Enemy(j) = True Then
                        Es(j) *= 10
                    End If
                    If EBall(j) = True Then
                        Ebxx(j) *= 10
                    End If
                Next
                Enemy(i) = False
                Exit Sub
            Case 23
                Ex(i) = 700
                EScore(i) = 80000
                Eb(i) = 300
                EbS = Eb(i)
                Eg(i) = "　　　　∧ ∧＿" & vbNewLine & "　 　／(ﾟ一ﾟ*)／＼" & vbNewLine & "  ／|￣￣∪∪|＼／" & vbNewLine & "　  |　 　 　|／" & vbNewLine & "　 　￣￣￣￣"
                Eh(i) = 80
                Es(i) = 0 : Esy(i) = 3
                Ebound(i) = True
                EActiveBallName(i) = "愛媛みかん"
                EActiveBall(i) = True
                EActiveBallNum(i) = 7
                Scroll = False
                E23Bo = False
                E23Sco = -1000
                ' BossFlag is set at spawn, so the player cannot fire from the moment this boss
                ' appears. Its entrance step in the frame loop moves it from x 700 to 500 over 200
                ' frames and keeps the flag set. Pattern 7 then clears the flag on its first shot.
                BossFlag = True
            Case 24
                EScore(i) = 500 '爆撃
                Eb(i) = 10
                Eg(i) = "／^o^＼ﾌｯｼﾞｯｻｰﾝ"
                Eh(i) = 50
                Es(i) = 3 : Esy(i) = 0
                EBom(i) = True
                EBomCoundDown(i) = 100
            Case 25
                ' E25NumSL and E25Num of this slot are not cleared here. Pattern 8 therefore
                ' continues from whatever counts the slot last held, so the first shot can come
                ' sooner than 12 frames and with a later speed in the cycle.
                EScore(i) = 500 '机ひっくり賢者
                Eb(i) = 15
                Eg(i) = "┻━┻ミ＼(｀Д´＼)"
                Eh(i) = 75
                Es(i) = 2 : Esy(i) = 0
                EActiveBallName(i) = "┻━┻"
                EActiveBall(i) = True
                EActiveBallNum(i) = 8

            Case 26
                EScore(i) = 250
                Eb(i) = 5
                Eg(i) = "ヽ(｀Д´#)ﾉ ﾑｷｰ!!"
                Eh(i) = 75
                Es(i) = 1 : Esy(i) = 0
                EActiveBallName(i) = "#"
                EActiveBall(i) = True
                EActiveBallNum(i) = 9
            Case 27
                EScore(i) = 500 'ファンネル
                Eb(i) = 900000
                Eg(i) = "ε━┳╋(｀Θ´*)ｶﾞｰﾄandｳﾃｰ!!"
                Eh(i) = 80
                Es(i) = 3 : Esy(i) = 0
                Ebound(i) = True
                EActiveBallName(i) = "F1"
                EActiveBall(i) = True
                EActiveBallNum(i) = 2
            Case 28
                Ex(i) = 700
                Ey(i) = 400
                EScore(i) = 100000
                Eb(i) = 180
                EbS = Eb(i)
                Eg(i) = "　  ﾉ～～～＼" & vbNewLine & "　 /´･ω･`  ＼ｼｮﾎﾞｰﾝ" & vbNewLine & " ／　　　　　  ＼"
                Eh(i) = 80
                Es(i) = 3 : Esy(i) = 0
                Ebound(i) = True
                Scroll = False
                BossFlag = True
                EActiveBallName(i) = "鷹ぁㄟ( ・◇･ )ㄏ"
                EActiveBall(i) = True
                EActiveBallNum(i) = 10
                Scroll = False
                E28Bo = False
                E28Sco = -1000
                ' E28Timer starts the pattern-10 drain from this moment. Shots never damage number
                ' 28, so at 2 Eb per second its 180 Eb lasts exactly 90 seconds before the defeat
                ' countdown starts.
                E28Timer = Timer
            Case 29
                EScore(i) = 100
                Eb(i) = 1
                Eg(i) = "⊂二二二（　＾ω＾）二二⊃ﾌﾞｰﾝ"
                Eh(i) = 100
                ' Es -4 and Esy -3 carry it right 4 px and up 3 px a frame from x -150. Ebound is
                ' set, so at y 0 it reverses instead of being freed.
                Es(i) = -4 : Esy(i) = -3
                Ex(i) = -150
                Ebound(i) = True
            Case 30
                EScore(i) = 300
                Eb(i) = 100
                Eg(i) = "ﾍ(ﾟ∀ﾟﾍ)ｱﾋｬ"
                Eh(i) = 50
                Es(i) = 1 : Esy(i) = 0
                EActiveBallName(i) = "ｱﾋｬ"
                EActiveBall(i) = True
                EActiveBallNum(i) = 11
            Case 32
                Ex(i) = -199
                EScore(i) = 80000
                Eb(i) = 400
                EbS = Eb(i)
                Eg(i) = "   　　　　／⌒ヽ " & vbNewLine & "   ⊂二二ニ( ^ω^）二⊃ " & vbNewLine & "      　 　|　   / " & vbNewLine & "   　 　 （　ヽノ ﾌﾞｰﾝ" & vbNewLine & "   　　　 ﾉ>ノ　 " & vbNewLine & "   三　　レﾚ "
                Eh(i) = 80
                Es(i) = 0 : Esy(i) = 3
                Ebound(i) = True
                EActiveBallName(i) = "ﾌﾞｰﾝ"
                EActiveBall(i) = True
                EActiveBallNum(i) = 12
                Scroll = False
                E32Bo = False
                E32NumSL = 0
                E32Num = 0
                E32Sco = -1000
                BossFlag = True
                ' EnemyNum is set to 32 before the loop below, which frees every live enemy not
                ' numbered 32. SelectEnemy writes EnemyNum only at its end, so without this order
                ' the loop would also free the boss's own slot.
                EnemyNum(i) = 32
                E18Bo = True
                E32Wz = 0
                For k = 1 To Hr
                    If Enemy(k) = True And EnemyNum(k) <> 32 Then
                        Enemy(k) = False
                        Ex(k) = -Int(Rnd * 45983)
                        Ey(k) = -Int(Rnd * 79727)
                        EActiveBall(k) = False
                        Ebound(k) = False
                    End If
                Next
            Case 33
                EScore(i) = 300
                Eb(i) = 1
                Eg(i) = "ｻﾜﾔｶ"
                Eh(i) = 50
                Es(i) = -3 : Esy(i) = 0
                Ex(i) = -100
            Case 34
                EScore(i) = 1000
                Eb(i) = 10
                Eg(i) = "( ´ー｀)ｱﾚ食べたいﾅｧ"
                Eh(i) = 50
                Es(i) = 2 : Esy(i) = 0
            Case 35
                EScore(i) = 300
                Eb(i) = 15
                Eg(i) = "ヽ(｀Д´#)ﾉ ﾑｷｰ!!"
                Eh(i) = 50
                Es(i) = 1 : Esy(i) = 0
                EActiveBallName(i) = "#"
                EActiveBall(i) = True
                EActiveBallNum(i) = 14
            Case 36
                EScore(i) = 300
                Eb(i) = 15
                Eg(i) = "ヽ(0Д0#)ﾉ ｳｷﾞｬｰ!"
                Eh(i) = 50
                Es(i) = 1 : Esy(i) = 0
                EActiveBallName(i) = "#"
                EActiveBall(i) = True
                EActiveBallNum(i) = 15
            Case 37
                ' Cases 37 to 41 act on every slot numbered 30 and then switch their own slot off.
                ' Unlike 15 and 22, they run to the end of the Sub, so the freed slot still takes
                ' its number from 37 to 41.
                For k = 1 To Hr
                    If EnemyNum(k) = 30 Then
                        Enemy(k) = False
                        EActiveBall(k) = False
                        EBom(k) = False
                        Ebound(k) = False
                        Ex(k) = -2348
                        Ey(k) = -1934
                    End If
                Next
                Enemy(i) = False
            Case 38
                For j = 1 To Hr
                    If EnemyNum(j) = 30 Then
                        Ey(j) -= 5
                    End If
                Next
                Enemy(i) = False
            Case 39
                For j = 1 To Hr
                    If EnemyNum(j) = 30 Then
                        Ey(j) += 5
                    End If
                Next
                Enemy(i) = False
            Case 40
                For j = 1 To Hr
                    If EnemyNum(j) = 30 Then
                        Esy(j) = 3
                        Ebound(j) = True
                    End If
                Next
                ' E30X also turns off the band drain of pattern 11 and makes COM hold Py inside
                ' 150 to 320.
                E30X = True
                Enemy(i) = False
            Case 41
                For j = 1 To Hr
                    If EnemyNum(j) = 30 Then
                        If Esy(j) < 0 Then
                            ' Each vertical speed grows by one away from zero. For example, 3
                            ' becomes 4 and -3 becomes -4. A speed of 0 takes the Else branch and
                            ' becomes 1.
                            Esy(j) -= 1
                        Else
                            Esy(j) += 1
                        End If
                    End If
                Next
                Enemy(i) = False
            Case 42
                EScore(i) = 80000
                Eb(i) = 600
                EbS = Eb(i)
                Eg(i) = "Akari@Pic"
                Eh(i) = 80
                Es(i) = 0 : Esy(i) = 3
                Ebound(i) = True
                EActiveBallName(i) = "Akari@Ball"
                EActiveBall(i) = True
                EActiveBallNum(i) = 16
                Scroll = False
                E32Bo = False
                E32NumSL = 0
                E32Num = 0
                E32Sco = -1000
                BossFlag = True
                EnemyNum(i) = 42
                NTR = False
                KuzuSco = -1000
                KuzuWz = 1
                KuzuP = 1
                KuzuP2 = -1
                ' The previous Aka handle is freed before the first image is loaded into it.
                ' KuzuWz 1 selects the first attack, and KuzuP and KuzuP2 set the starting steps
                ' of the roaming emitter of attack 4. NTR off and KuzuSco -1000 leave the damage
                ' window closed and the death sequence idle.
                DeleteGraph(Aka)
                Aka = LoadGraph("Aka\1.png")
            Case Else
                ' Any value without its own case, such as 31 or any above 42, gives a placeholder
                ' that moves left and down 1 px a frame and bounces. Its Eh of 0 stays 0 after the
                ' scaling below.
                Eb(i) = 1 '不明
                Eg(i) = "?????"
                Eh(i) = 0
                Es(i) = 1
                Esy(i) = 1
                Ebound(i) = True
        End Select
        EnemyNum(i) = x
        ' 13 and 14 are stored as 11. They therefore share the blue drawing, the large hit box,
        ' the entrance to x 400 and the E11Sco defeat sequence that the frame loop keys on 11.
        If x = 13 Or x = 14 Or x = 15 Then EnemyNum(i) = 11 'ウナくん
        If x = 19 Then EnemyNum(i) = 19
        ' Every case that reaches this line has its Eh scaled. For example, case 1's 20 becomes
        ' 80, the width added to Ex in the boss hit boxes. Enemies that the frame loop writes
        ' directly skip this and keep the Eh they are given, as do cases 15 and 22, which leave
        ' early.
        Eh(i) *= 4
    End Sub
    '以下ボスの移動
    Private Sub Qu(x1 As Long, y1 As Long, x2 As Long, y2 As Long)
        '未使用
    End Sub
    Private Sub Qu2(x1 As Long, y1 As Long, x2 As Long, y2 As Long)
        '未使用
    End Sub
End Module
