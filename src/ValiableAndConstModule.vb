''' <summary>
''' Shared globals and constants used across the modules: window settings, the scene code Func read
''' by Main, play-area bounds, image handles, the frame counter and the Start-press flag.
''' </summary>
Module ValiableAndConstModule
    Public WindowMode As Integer 'ウィンドウモード
    Public sTitle As String 'Windowsタイトル

    Public Func As Integer '関数
    Public Const SCREEN_X As Integer = 0
    ''' <summary>
    ''' Equals GAME_TOP; the play area is 640 by 384, exactly 20 by 12 chips of CHIPSIZE 32.
    ''' </summary>
    Public Const SCREEN_Y As Integer = 62
    Public Const SCREEN_W As Integer = 640
    Public Const SCREEN_H As Integer = 384

    ''' <summary>
    ''' Integer booleans for DxLib calls and pad state, compared with = DTRUE rather than used as
    ''' Boolean.
    ''' </summary>
    Public Const DTRUE As Integer = 1
    Public Const DFALSE As Integer = 0

    Public Const FUNC_INIT As Integer = 0 '初期化・イメージロード
    Public Const FUNC_TITLE As Integer = 100 'タイトル
    Public Const FUNC_PLAYINIT As Integer = 200 'プレイ初期１
    Public Const FUNC_STAGEINIT As Integer = 250 'ステージ初期化
    Public Const FUNC_MAIN As Integer = 300
    Public Const FUNC_CLEAR As Integer = 400
    Public Const FUNC_GAMEOVER As Integer = 500
    Public Const FUNC_QUIT As Integer = 600


    '画像ハンドル
    Public hndTitle As Integer
    Public hndClear As Integer
    Public hndAllClear As Integer
    Public hndGameOver As Integer

    Public Const CHIPSIZE As Integer = 32
    Public Const GAME_TOP As Integer = 62

    Public vGameTime As Long
    ''' <summary>
    ''' Shared by Title, Clear and GameOver; True while a Start press has already been acted on.
    ''' </summary>
    Public vPush As Boolean

    'BGM
    Public Const BGM_TITLE As Integer = 0
    Public Const BGM_GAME As Integer = 1
    Public Const BGM_CLEAR As Integer = 2
    Public Const BGM_GAMEOVER As Integer = 3


    'SE
    Public Const SE_JUMP As Integer = 0
    Public Const SE_DAMAGE As Integer = 1

    ''' <summary>
    ''' VB array bounds are inclusive, so oGhost(GHOST_MAX) has 101 entries, one more than the loops
    ''' use. Likewise sMapData below is 21 by 13 while the map uses 20 by 12.
    ''' </summary>
    Public Const GHOST_MAX As Integer = 100

    'マップデータ用配列
    Public sMapData(20, 12) As String

End Module
