' Declares the shared state of the Main module as Private fields only, so only code inside Main
' can read or write it. Most per-slot data is kept as parallel arrays sized from Hr, so one index
' links a slot's flags, coordinates, counters and strings. Fields with no array bounds or no
' created object start as Nothing and must be assigned before use.
Imports System.IO

Module Main
    Private Const AES As Boolean = False
    ''' <summary>
    ''' Binds the Windows kernel32 Sleep function, which blocks the calling thread for the given
    ''' number of milliseconds, so this module needs that library at run time.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    ''' <summary>
    ''' Starts as Nothing; a Random instance must be created before any call on it.
    ''' </summary>
    Private RandomSeed As Random
    Private StartInt As Integer
    Private ReBo As Boolean
    Private ReBoNum As Integer
    Private COM As Boolean = False 'コンテニュー実装版かをフラグ

    Private Happi As Boolean = False
    Private HappiNum As Integer
    Private HappiBo As Boolean
    Private HappiX As Integer
    Private HappiBufX As Single
    Private HappiBufY As Single
    'OS依存版だぜ
    Private PlayerName As String = "TESTPLAYER"

    Private ReplayON As Boolean = True
    Private ReplayFile As String = "RePlay1.dat"
    Private RePlayPlay As Boolean = False
    ''' <summary>
    ''' Field initializers run in declaration order, so Hr must stay above the arrays it sizes;
    ''' below them it would still read 0 and each array would get one element. With 500, each array
    ''' holds 501 elements, indices 0 to 500.
    ''' </summary>
    Private Hr As Integer = 500 '爆発本数

    ''' <summary>
    ''' Every array from here to HPupY except MapLine uses the bound Hr, so an index valid for one
    ''' is valid for all of them.
    ''' </summary>
    Private B(Hr) As Boolean
    Private Bhappi(Hr) As Integer
    Private BhappiBo(Hr) As Boolean
    Private Bx(Hr) As Single
    Private By(Hr) As Single
    Private Enemy(Hr) As Boolean
    Private EnemyNum(Hr) As Integer
    Private Ex(Hr) As Single
    Private Ey(Hr) As Single
    Private Eb(Hr) As Integer
    Private Eh(Hr) As Integer
    Private EScore(Hr) As Integer
    Private Eg(Hr) As String
    Private Es(Hr) As Single
    Private Esy(Hr) As Single
    Private Ebound(Hr) As Boolean
    Private EActiveBall(Hr) As Boolean
    Private EActiveBallName(Hr) As String
    Private EActiveBallNum(Hr) As Integer
    Private EBall(Hr) As Boolean
    Private Ebx(Hr) As Single
    Private Eby(Hr) As Single
    Private Est(Hr) As String
    Private Ebxx(Hr) As Single
    Private Ebyy(Hr) As Single
    Private EbBound(Hr) As Boolean
    Private EBom(Hr) As Boolean
    Private EBomCoundDown(Hr) As Integer
    ''' <summary>
    ''' The fixed upper bound 24 gives 25 entries, whatever Hr is.
    ''' </summary>
    Private MapLine(24) As String
    Private E25Num(Hr) As Integer
    Private E25NumSL(Hr) As Integer
    Private E35Num(Hr) As Integer
    Private E36Num(Hr) As Integer
    Private E36Num2(Hr) As Integer
    Private HPup(Hr) As Boolean
    Private HPupX(Hr) As Integer
    Private HPupY(Hr) As Integer

    Private Rep As Long
    Private RePlayPlayBallPatternBuffer As Integer
    Private RePlayPlayBall As Boolean
    ''' <summary>
    ''' No bounds are given, so this is Nothing until an array is assigned.
    ''' </summary>
    Private RePlayLoad() As String
    ''' <summary>
    ''' StreamReader comes from System.IO, which is why that namespace is imported.
    ''' </summary>
    Private RRF As StreamReader

    Private ReNum As Integer
    Private ReStr As String
    Private ReplayBallOn As Boolean
    Private ReplayBall As Long
    Private ReplayEnemy As Long
    Private ReplayNum As Long
    '-----------------------------------------Main--------------------------------------------------
    Private Musics, RastMusic As Integer
    '-----------------------------------------Main--------------------------------------------------
    Private B12, B34, B56, B78, Bend, BDANMA As Integer 'Bend=本数数え
    Private Px, Py As Long 'プレイヤーのx座標、y座標
    Private HP As Long
    Private Score As Double
    Private EbS As Integer
    Private MapReload As Boolean
    Private Bs As Integer


    ''' <summary>
    ''' Two-dimensional with no bounds yet; it must be ReDim'd or assigned before any element is
    ''' read.
    ''' </summary>
    Private Map(,) As Long
    Private Ps As Long
    Private MX, LastMX As Long
    Private MapNum As Long
    Private BallActive As Boolean
    Private CourseSl As Long
    Private MAPNUMS As Long
    Private Scroll As Boolean

    Private E11Num As Single
    Private E11Bo As Boolean
    Private E11Sco As Long
    Private E18Bo As Boolean
    Private E18Sco As Long
    Private E23Bo As Boolean
    Private E23Sco As Long

    Private E23num As Long
    Private BossFlag As Boolean
    Private EndFlag, StartFlag, StopFlag As Boolean
    Private BomFlag As Boolean
    Private HpFlag As Boolean
    Private UpUp As Integer
    Private Cont, ContMax As Integer
    Private E28Bo As Boolean
    Private E28Sco As Integer
    Private E28Num, E28NumSL As Integer
    Private E28Num2, E28NumSL2 As Integer
    Private E28Timer As Single
    Private Star As Long
    Private StarBo As Boolean
    Private E32Bo As Boolean
    Private E32NumSL As Integer
    Private E32Num As Integer
    Private E32Sco As Integer
    Private E32Num2 As Integer
    Private E32NumSl2 As Integer
    Private E32Wz As Integer
    Private E32WzNum As Integer
    Private NTR As Boolean
    Private NTRNum As Integer
    Private KuzuSleep As Integer
    Private KuzuX As Boolean
    Private KuzuNum, KuzuNum2 As Integer
    Private KuzuSl, KuzuSl2 As Integer
    Private KuzuWz, KuzuWz2 As Integer
    Private KuzuP, KuzuP2 As Integer
    Private KuzuB As Integer
    Private KuzuSco As Integer
    Private KuzuZX, KuzuZY As Single
    Private KuzuBo As Boolean
    Private E30X As Boolean
    Private Aka As Integer
    Private Title As Integer
    Private Ending As Integer 'エンディング画像用変数
    ''' <summary>
    ''' Dim at module level means Private, so these fields are as hidden as the ones above.
    ''' </summary>
    Dim FPS, FPSNum As Integer
    Dim WindowMode As Integer
    Dim FPSon As Boolean 'FPSshowをONにするフラグ
    Dim MapSs As Boolean
    Dim ContBo As Boolean
    Dim BallPattern As Integer
    Dim BallSleep As Integer
    Dim BallChangeSleep As Integer
    Dim BallOuch As Integer
    Dim BallSpeedHeat As Integer
    Dim BallHeat As Integer
    Dim SaveOn As Boolean
    Dim HPUPcolor, EnemyColor, EnemyBallColor As UInteger
End Module
