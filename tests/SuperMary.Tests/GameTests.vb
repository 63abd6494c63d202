' The game keeps its state in modules, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts as Start on the title does: stage 1 of loop 1, a new player, the stage's ghosts.
''' Stage 1 (01.txt, pos01.txt): player at (64, 320), floor at row 11 with a needle at column 6, a
''' ghost at (384, 256) walking left between blocks at columns 10 and 17 of row 8, the door at
''' column 18 of row 10.
''' </summary>
Public Class GameTests
    ''' <summary>
    ''' Runs once before any test: the working folder becomes the test binaries' folder, so
    ''' config.ini, the map files and the images are found by their relative names.
    ''' </summary>
    Shared Sub New()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        ImageLoad()
    End Sub

    ''' <summary>
    ''' Each test gets fresh state: the settings are read again, which undoes any change made by
    ''' ConfigIniSetsTheWindowRateAndButtons, and all keys are released before the stage is set up.
    ''' </summary>
    Public Sub New()
        ReadConfig()
        Press()
        vPush = False
        PlayInit()
        StageInit()
        Func = FUNC_MAIN
    End Sub

    ''' <summary>
    ''' Replaces the held keys with exactly pKeys; with no arguments, every key is up. Key i of
    ''' DX.PadKeys sets pad bit i, so Z is trigger 0 (jump), X is trigger 1 (dash), C is trigger 2
    ''' and Space is PAD_INPUT_10 (Start).
    ''' </summary>
    Private Shared Sub Press(ParamArray pKeys() As Keys)
        DX.HeldKeys.Clear()
        DX.HeldKeys.UnionWith(pKeys)
    End Sub

    Private Shared Sub MoveFrames(pCount As Integer)
        For i As Integer = 1 To pCount
            MerryMove()
        Next
    End Sub

    ''' <summary>
    ''' Runs pRead in a new working folder that holds only pFile, with pText in it.
    ''' </summary>
    Private Shared Sub InFolderWith(pFile As String, pText As String, pRead As Action)
        Dim vHome As String = Directory.GetCurrentDirectory()
        Dim vDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(vDir)
        File.WriteAllText(Path.Combine(vDir, pFile), pText)
        ' The Finally restores the working folder and deletes the temporary one even when pRead
        ' throws, so later tests still find their files.
        Try
            Directory.SetCurrentDirectory(vDir)
            pRead()
        Finally
            Directory.SetCurrentDirectory(vHome)
            Directory.Delete(vDir, True)
        End Try
    End Sub

    Private Shared Function GameWindow() As Form
        ' The window opened last is taken to be the one DxLib_Init showed.
        Return Application.OpenForms.Cast(Of Form)().Last()
    End Function

    <Fact>
    Public Sub StartOpensTheConfiguredWindowOnTheTitle()
        DxInit()
        Assert.Equal("SuperMary", GameWindow().Text)
        ' The test config.ini gives WindowMode 1, and DxLib_Init removes the border only for 0.
        Assert.Equal(FormBorderStyle.Sizable, GameWindow().FormBorderStyle)
        Assert.True(hndTitle > 0)
        Func = FUNC_TITLE
        Title()
        Assert.Equal(FUNC_TITLE, Func)
        DX.DxLib_End()
    End Sub

    <Fact>
    Public Sub StartOnTheTitleBeginsStageOneWithANewPlayer()
        NextStage()
        StageInit()
        GetMerry().Damage()
        Func = FUNC_TITLE
        Press(Keys.Space)
        Title()
        Assert.Equal(FUNC_PLAYINIT, Func)
        PlayInit()
        StageInit()
        Assert.Equal(1, Stage())
        Assert.Equal(1, NowLoop())
        Assert.Equal(5, GetMerry().HP)
        Assert.Equal({64.0, 320.0}, {GetMerry().X, GetMerry().Y})
        Assert.Equal({384.0, 256.0}, {getGhost(99).X, getGhost(99).Y})
        Assert.Equal({1, 3, 2}, {Chip(0, 11), Chip(6, 11), Chip(18, 10)})
        GameMain()
    End Sub

    <Fact>
    Public Sub PlayerWalksDashesJumpsWithCarryAndStopsAtAWall()
        Press(Keys.Right)
        MoveFrames(1)
        ' Walking moves 2 pixels a frame; with dash held the step is 4, so 66 becomes 70.
        Assert.Equal(66.0, GetMerry().X)
        Press(Keys.Right, Keys.X)
        MoveFrames(1)
        Assert.Equal(70.0, GetMerry().X)
        Press(Keys.Right, Keys.Z)
        MoveFrames(1)
        Press()
        MoveFrames(1)
        Assert.Equal({74.0, 307.0}, {GetMerry().X, GetMerry().Y})
        MoveFrames(30)
        Assert.Equal({126.0, 320.0}, {GetMerry().X, GetMerry().Y})

        MerrySetPosition(34, 320)
        Press(Keys.Left)
        MoveFrames(3)
        ' From 34, walking left stops at 32 instead of reaching 28.
        Assert.Equal(32.0, GetMerry().X)
    End Sub

    <Fact>
    Public Sub BlocksStopJumpsAndFallsAndLandingSnapsToTheTile()
        ' Under the block at column 10 of row 8, a jump is cut off at that block and falls back.
        MerrySetPosition(320, 320)
        Press(Keys.Z)
        MoveFrames(1)
        Press()
        Dim vTop As Double = 320
        For i As Integer = 1 To 40
            MerryMove()
            vTop = Math.Min(vTop, GetMerry().Y)
        Next
        ' The highest point stays under the block at row 8, whose bottom edge is at 8 * 32 + 32 =
        ' 288.
        Assert.InRange(vTop, 257, 288)
        Assert.Equal(320.0, GetMerry().Y)

        ' Walking off the top of that block falls to the floor.
        MerrySetPosition(320, 224)
        Press(Keys.Right)
        MoveFrames(60)
        Assert.Equal(320.0, GetMerry().Y)

        ' Two pixels above the floor, the fall lands on the tile boundary.
        MerrySetPosition(64, 318)
        Press()
        MoveFrames(5)
        Assert.Equal(320.0, GetMerry().Y)
    End Sub

    <Fact>
    Public Sub PushingAgainstAJumpSlowsItWithoutTurningIt()
        Press(Keys.Right, Keys.Z)
        MoveFrames(1)
        Dim vStartX As Double = GetMerry().X
        Press(Keys.Left)
        MoveFrames(10)
        ' 2 + 1.9 + ... + 1.1 instead of 10 times 2.
        Assert.InRange(GetMerry().X - vStartX, 15.4, 15.6)
        ' The carry slows to 0 and stays there until the landing.
        MoveFrames(15)
        Assert.InRange(GetMerry().X - vStartX, 20.9, 21.1)
    End Sub

    <Fact>
    Public Sub GhostsTurnAtBlocksAndAreTwiceAsFastOnLoopTwo()
        For i As Integer = 1 To 40
            GhostMain()
        Next
        ' 32 frames left to the block at column 10, then 7 back to the right.
        Assert.Equal(359.0, getGhost(99).X)

        ' Six calls reach stage 7; the seventh wraps to stage 1 of loop 2.
        For i As Integer = 1 To 7
            NextStage()
        Next
        StageInit()
        GhostMain()
        Assert.Equal({1, 2}, {Stage(), NowLoop()})
        ' One frame on loop 2 moves the ghost 2 pixels: 384 - 2 = 382.
        Assert.Equal(382.0, getGhost(99).X)
    End Sub

    <Fact>
    Public Sub GhostContactCostsOneHpWithInvincibilityAndTheLastEndsTheGame()
        MerrySetPosition(getGhost(99).X, getGhost(99).Y)
        GameMain()
        HitCheck()
        ' HP starts at 5, and the ghost contact costs one.
        Assert.Equal(4, GetMerry().HP)
        Assert.True(getInvinsible())
        MoveFrames(60)
        Assert.False(getInvinsible())

        ' Each damage is followed by 60 frames, so invincibility has ended before the next one.
        ' After these three, HP is 1.
        For i As Integer = 1 To 3
            MerryDamage()
            MoveFrames(60)
        Next
        Assert.Equal(FUNC_MAIN, Func)
        MerryDamage()
        Assert.Equal(0, GetMerry().HP)
        Assert.False(getInvinsible())
        Assert.Equal(FUNC_GAMEOVER, Func)
    End Sub

    <Fact>
    Public Sub NeedleUnderTheLeftFootEndsTheGameAndGameOverReturnsToTheTitle()
        ' At 161 the player's box reaches column 6 (x 192 to 223), but the left foot is still in
        ' column 5. At 192 the left foot stands on the needle.
        MerrySetPosition(161, 320)
        MoveFrames(1)
        Assert.Equal(FUNC_MAIN, Func)
        MerrySetPosition(192, 320)
        MoveFrames(1)
        Assert.Equal(FUNC_GAMEOVER, Func)

        ' The game over scene lasts 365 * 12 calls, and only the last one returns to the title.
        For i As Integer = 1 To 365 * 12 - 1
            GameOver()
        Next
        Assert.Equal(FUNC_GAMEOVER, Func)
        GameOver()
        Assert.Equal(FUNC_TITLE, Func)

        GoGameOver()
        ' Start ends the game over scene at once.
        Press(Keys.Space)
        GameOver()
        Assert.Equal(FUNC_TITLE, Func)
    End Sub

    <Fact>
    Public Sub DoorClearsTheStageAndStageSevenLeadsToLoopTwo()
        ' The door is at column 18: 18 * 32 = 576.
        MerrySetPosition(576, 320)
        MoveFrames(1)
        Assert.Equal(FUNC_CLEAR, Func)
        ' The clear scene lasts 900 calls before the next stage begins.
        For i As Integer = 1 To 899
            Clear()
        Next
        Assert.Equal(FUNC_CLEAR, Func)
        Clear()
        Assert.Equal({FUNC_STAGEINIT, 2}, {Func, Stage()})

        Func = FUNC_CLEAR
        SetSceneTimer()
        Press(Keys.Space)
        Clear()
        Assert.Equal({FUNC_STAGEINIT, 3}, {Func, Stage()})

        For i As Integer = 4 To 7
            NextStage()
        Next
        ' With one frame left on the timer, a single Clear advances from stage 7.
        SetSceneTimer(1)
        Clear()
        Assert.Equal({1, 2}, {Stage(), NowLoop()})
    End Sub

    <Fact>
    Public Sub ConfigIniSetsTheWindowRateAndButtons()
        Assert.Equal({1, 60, DFALSE, 0, 1}, {WindowMode, FPS(), ShowFPS(), JumpBtn, DashBtn})
        ' The line is split only at its first "=", so Title becomes "A=B". DashBtn is absent, so
        ' it keeps its value.
        InFolderWith("config.ini", "WindowMode=0" & vbLf & "Title=A=B" & vbLf & "FPS=30" & vbLf & "ShowFPS=1" & vbLf & "JumpBtn=2", AddressOf ReadConfig)
        Assert.Equal({0, 30, DTRUE, 2}, {WindowMode, FPS(), ShowFPS(), JumpBtn})
        Assert.Equal("A=B", sTitle)
        ' With JumpBtn 2, Z (trigger 0) no longer jumps, but C (trigger 2) does.
        Press(Keys.Z)
        MoveFrames(2)
        Assert.Equal(320.0, GetMerry().Y)
        Press(Keys.C)
        MoveFrames(2)
        Assert.Equal(307.0, GetMerry().Y)
    End Sub

    <Fact>
    Public Sub FrameRateIsHeldToTheTarget()
        Dim vFPS As New FPSControl.FPSCtrl(60, 60)
        Dim vWatch As Stopwatch = Stopwatch.StartNew()
        For i As Integer = 1 To 30
            vFPS.Update()
            vFPS.Wait()
        Next
        ' 30 frames at 60 FPS take about 500 ms; the 10 ms allowance covers the sleeps being
        ' rounded to whole milliseconds.
        Assert.True(vWatch.ElapsedMilliseconds >= 30 * 1000 / 60 - 10)
        Assert.InRange(vFPS.FPS, 1, 61)
    End Sub

    <Fact>
    Public Sub EscOrClosingTheWindowQuits()
        DxInit()
        Assert.Equal(DFALSE, CheckQuit())
        Press(Keys.Escape)
        Assert.Equal(DTRUE, CheckQuit())
        Press()
        ' With no key held, closing the window alone also quits.
        GameWindow().Close()
        Assert.Equal(DTRUE, CheckQuit())
    End Sub

    <Fact>
    Public Sub BoxesThatOnlyShareAnEdgeDoNotTouch()
        Dim vGhost As New Ghost(0, 0, 0)
        ' 32-pixel boxes at 0 and 32 only share an edge; at 31 they overlap by one pixel.
        Assert.False(IsHit(vGhost, New Ghost(32, 0, 0)))
        Assert.False(IsHit(vGhost, New Ghost(0, 32, 0)))
        Assert.True(IsHit(vGhost, New Ghost(31, 31, 0)))
    End Sub

    <Fact>
    Public Sub NoGhostIsMadeWhenAllSlotsAreTaken()
        GhostClear()
        For i As Integer = 1 To GHOST_MAX
            GhostCreate(64, 64, 0)
        Next
        ' With every slot taken, GhostID has no free slot to give and returns -1, so the extra
        ' GhostCreate adds nothing.
        Assert.Equal(-1, GhostID())
        GhostCreate(64, 64, 0)
        Assert.False(GhostExists(GHOST_MAX))
    End Sub

    <Fact>
    Public Sub AShortMapLineReadsAsEmptyTiles()
        ' Each row holds only two tiles; columns past the end of a row read as 0, and DrawMap must
        ' still draw them.
        InFolderWith("01.txt", String.Join(vbLf, Enumerable.Repeat("11", 12)), AddressOf MapLoad)
        Assert.Equal({1, 0}, {Chip(1, 5), Chip(2, 5)})
        DrawMap()
    End Sub
End Class
