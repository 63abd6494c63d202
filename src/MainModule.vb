' Runs the game. After reading the config and starting DxLib, it loops once per frame: it clears
' the back buffer, runs the scene chosen by the shared Func code, then flips the screen and waits
' on the frame limiter. Scenes hand over by assigning Func, here or in gameplay code such as
' Merry's door and needle checks. The sequence is init, title, play init, stage init, main, then
' either clear (back to stage init) or game over (back to title). Start presses go through vPush,
' which must return to False on a released frame before another press counts, so one held press
' cannot skip two scenes.
Imports DxLibDLL

Module MainModule
    Private vSceneTimer As Integer

    Private oFPS As FPSControl.FPSCtrl

    'ゲームのメイン関数
    Sub Main()
        Form1.Hide() 'フォームを非表示にする。

        ReadConfig()
        DxInit()
        ' The first frame loads images and sound.
        Func = FUNC_INIT
        oFPS = New FPSControl.FPSCtrl(60, 60)
        oFPS.TargetFPS = FPS()

        Do
            oFPS.Update()
            DX.ClearDrawScreen() '裏画面を消す
            '---------------------------------------------------------------
            Select Case Func '各シーン振り分け
                '---------------------------------------------------------------
                Case FUNC_QUIT
                    Exit Do

                Case FUNC_INIT
                    ImageLoad() '画像をロードする。
                    GameInit() 'ゲームの初期設定をする。
                    Func = FUNC_TITLE
                Case FUNC_TITLE
                    Title() 'タイトル処理
                Case FUNC_PLAYINIT
                    PlayInit() 'ゲームの初期設定
                    Func = FUNC_STAGEINIT
                Case FUNC_STAGEINIT
                    StageInit()
                    Func = FUNC_MAIN
                Case FUNC_MAIN
                    GameMain() 'メイン処理
                Case FUNC_CLEAR
                    Clear() 'クリア処理
                Case FUNC_GAMEOVER
                    GameOver()
            End Select
            '---------------------------------------------------------------
            If ShowFPS() = DTRUE Then
                DX.DrawString(50, 446, Format(oFPS.FPS, "00.0"), DX.GetColor(255, 255, 255))
                'FPS描画
            End If '-- ShowFPS --

            ' Shows the frame drawn on the back buffer; Wait then holds the loop to the limiter's
            ' target rate.
            DX.ScreenFlip()
            oFPS.Wait()
        Loop Until CheckQuit() = DTRUE

        DX.DxLib_End()
        End
    End Sub

    'DXライブラリ初期化処理
    Public Sub DxInit()
        ' The window mode has to be chosen before DxLib_Init, so this call comes first.
        DX.ChangeWindowMode(WindowMode) '表示モードをウィンドウに
        DX.DxLib_Init() 'DXライブラリ初期化処理
        DX.SetWindowText(sTitle) 'ウィンドウタイトル
        ' All drawing goes to the back buffer, which ClearDrawScreen and ScreenFlip in Main depend
        ' on.
        DX.SetDrawScreen(DX.DX_SCREEN_BACK)
    End Sub

    'イメージのロード
    Public Sub ImageLoad()
        hndTitle = DX.LoadGraph("m\title.png")
        hndClear = DX.LoadGraph("m\clear.png")
        hndAllClear = DX.LoadGraph("m\allclear.png")
        hndGameOver = DX.LoadGraph("m\gameover.png")

        LoadChipGraph()
        LoadCharaGraph()
        LoadSound()
    End Sub

    'ゲーム初期化
    Public Sub GameInit()
        PlayBGM(BGM_TITLE, True)
    End Sub

    'ゲームタイトル画面
    Public Sub Title()
        '----表示--------------------------------------
        DX.DrawGraph(0, 0, hndTitle, DFALSE)
        '----キー--------------------------------------
        Dim vJoy As JoyPadInfo
        vJoy = Stick()

        If vJoy.Start = DTRUE Then
            ' Edge detection: a press acts only if Start was released on some earlier frame.
            If vPush = False Then
                StopBGM(BGM_TITLE)
                Func = FUNC_PLAYINIT
                vPush = True
            End If
        Else
            vPush = False
        End If
    End Sub

    Public Sub PlayInit()
        ' Runs only when a new game starts, so the stage number, lap and Merry's HP carry over
        ' between stages. MerryCreate must run before StageInit because ReadPosition moves the
        ' existing Merry.
        ResetStage()
        MerryCreate()
        vGameTime = 0
    End Sub

    Public Sub StageInit()
        PlayBGM(BGM_GAME, True)
        ' Cleared before ReadPosition adds the new stage's ghosts; without this, the previous
        ' stage's ghosts would stay in the pool.
        GhostClear()
        MapLoad() 'マップデータロード
        ReadPosition()
    End Sub

    Public Sub GameMain()
        ' The map is drawn first so sprites appear on top of it, and HitCheck runs after both
        ' moves so it compares this frame's positions.
        DrawMap() 'マップ表示
        DrawInfo()
        MerryMain() 'メリーメインルーチン
        GhostMain()
        HitCheck()
        ' Wrapped to stay below 99999999; Merry uses its parity to blink while invincible.
        vGameTime = (vGameTime + 1) Mod 99999999&
    End Sub

    Public Sub Clear()


        ' Stage 7 is the last stage before NextStage wraps to stage 1, so it shows the all-clear
        ' picture.
        If Stage() = 7 Then
            mDrawGraph(0, 0, hndAllClear, DFALSE)
        Else
            mDrawGraph(0, 0, hndClear, DFALSE)
        End If

        ' Merry sets this timer to 900 frames on reaching the door. Whichever comes first, the
        ' countdown reaching zero or a fresh Start press, advances to the next stage.
        vSceneTimer -= 1
        Dim vJoy = Stick()

        If vSceneTimer <= 0 Then
            StopBGM(BGM_CLEAR)
            NextStage()
            Func = FUNC_STAGEINIT
        Else
            If vJoy.Start = DTRUE Then
                If vPush = False Then
                    StopBGM(BGM_CLEAR)
                    NextStage()
                    Func = FUNC_STAGEINIT
                    vPush = True
                End If
            Else
                vPush = False
            End If
        End If
    End Sub

    Public Sub GameOver()
        mDrawGraph(0, 0, hndGameOver, DFALSE)
        vSceneTimer -= 1
        Dim vJoy = Stick()

        If vSceneTimer <= 0 Then
            SoundModule.StopBGM(BGM_GAMEOVER)
            SoundModule.PlayBGM(BGM_TITLE, True)
            Func = FUNC_TITLE
        Else
            If vJoy.Start = DTRUE Then
                If vPush = False Then
                    SoundModule.StopBGM(BGM_GAMEOVER)
                    SoundModule.PlayBGM(BGM_TITLE, True)
                    vPush = True
                    Func = FUNC_TITLE
                End If
            Else
                vPush = False
            End If
        End If
    End Sub

    Public Function CheckQuit() As Integer
        ' ProcessMessage returns -1 when the window is closed or DxLib fails; Or evaluates both
        ' calls every time.
        If (DX.ProcessMessage() = -1 Or DX.CheckHitKey(DX.KEY_INPUT_ESCAPE) = DTRUE) Then
            CheckQuit = DTRUE
        Else
            CheckQuit = DFALSE
        End If
    End Function

    Public Sub SetSceneTimer(Optional pTime As Integer = 180)
        vSceneTimer = pTime
    End Sub

    Public Sub GoGameOver()
        SoundModule.StopBGM(BGM_GAME)
        SoundModule.PlayBGM(BGM_GAMEOVER, False)
        ' 4380 frames, about 73 seconds at 60 frames per second, unless Start is pressed first.
        SetSceneTimer(365 * 12)
        Func = FUNC_GAMEOVER
    End Sub
End Module
