''' <summary>
''' Merry is the player sprite. Each frame, MoveEx reads the pad and builds a tentative position,
''' then tests it against blocks. It then settles the jump and ground state, commits X and Y, and
''' checks for door and needle chips. Horizontal input moves her directly on the ground but only
''' trims her momentum in the air. Vertical motion comes from fJumpPow, which drops by one each
''' airborne frame. Damage and IsInvinsible serve HitCheckModule, and DrawEx blinks her while the
''' invincibility counter runs.
''' </summary>
Public Class Merry
    Inherits Sprite

    Private fPow As Integer
    Private fDir As Integer
    Private fInvinsible As Integer '無敵時間カウント


    Private IsJump As Boolean
    Private fJumpPow As Integer
    Private fJumpForward As Double
    Private NoGround As Boolean

    '↓↓当たり判定に係る変数たち↓↓
    Private UpLeft As Boolean
    Private UpRight As Boolean
    Private DownLeft As Boolean
    Private DownRight As Boolean
    Private GrndLeft As Boolean
    Private GrndRight As Boolean

    Public Sub New(pPow As Integer, pX As Integer, pY As Integer)
        fDir = 0
        ' pPow is not used; every new Merry starts with 5 HP.
        fPow = 5
        X = pX
        Y = pY
        fInvinsible = 0
        ' Makes Sprite.Move clamp to the play area instead of setting Out.
        Revise = DTRUE
    End Sub

    Public Sub DrawEx()
        If fInvinsible <> 0 Then
            ' While invincible she is drawn only on even frames, which makes her flash.
            If vGameTime Mod 2 = 0 Then
                mDrawGraph(CInt(X), CInt(GAME_TOP + Y), CharaHandle(fDir), DTRUE)
            End If
        Else
            mDrawGraph(CInt(X), CInt(GAME_TOP + Y), CharaHandle(fDir), DTRUE)
        End If
    End Sub

    Public Sub MoveEx()
        ' Setting the handle also refreshes Width and Height from the image, which the corner
        ' probes use.
        Handle = CharaHandle(0)
        Dim TempX As Double = X
        Dim TempY As Double = Y

        Dim vMove As Double = 2

        If IsJump = True Then
            ' The decrement comes first, so a jump of 14 rises 13, 12 and so on, reaches 0 after
            ' 14 frames, then falls faster each frame. vMove 0 stops direct walking in the air.
            fJumpPow -= 1
            TempY = TempY - fJumpPow
            vMove = 0
            TempX += fJumpForward
        End If

        Dim vJoy As JoyPadInfo
        vJoy = Stick()

        Dim vDashMode As Integer = 1 '通常ダッシュ
        If vJoy.GetTrig(DashBtn) = DTRUE Then
            vDashMode = 2 '加速ダッシュ
        End If

        If vJoy.Left = DTRUE Then
            If IsJump = False Then
                ' On the ground, one frame moves her 2 pixels, or 4 with the dash button.
                TempX = TempX - (vMove * vDashMode)
                fDir = DIR_LEFT
            ElseIf fDir = DIR_RIGHT Then
                'ジャンプ中に左キーを押す
                Dim vForce As Double
                'ジャンプ中に逆方向に行く
                If vDashMode = 2 Then
                    vForce = 1 '加速ダッシュ
                Else
                    vForce = 0.1 '通常ダッシュ
                End If
                ' Pressing against the jump only brakes it: forward speed shrinks by 1 with dash
                ' or 0.1 without, and stops at 0, so she cannot reverse or turn mid-air.
                fJumpForward -= vForce
                If fJumpForward <= 0 Then
                    fJumpForward = 0
                End If
            End If
        End If

        If vJoy.Right = DTRUE Then
            If IsJump = False Then
                TempX = TempX + (vMove * vDashMode)
                fDir = DIR_RIGHT
            ElseIf fDir = DIR_LEFT Then
                'ジャンプ中に右キーを押す
                Dim vForce As Double
                '加速ダッシュだったら移動量加算
                If vDashMode = 2 Then
                    vForce = 1
                Else
                    vForce = 0.1
                End If
                fJumpForward += vForce
                If fJumpForward >= 0 Then
                    fJumpForward = 0
                End If
            End If
        End If

        CheckBlock(TempX, TempY)
        ' Only the corners on the facing side can cancel the horizontal step; the vertical step is
        ' kept.
        If fDir = DIR_RIGHT Then
            If DownRight Or UpRight Then
                TempX = X
            End If
        Else
            If DownLeft Or UpLeft Then
                TempX = X
            End If
        End If

        ' The ground probes use the old X with the new Y, one pixel below her feet. On landing, Y
        ' snaps to a multiple of CHIPSIZE (100 becomes 96) and all jump motion is cleared. With no
        ' ground she counts as jumping, so walking off a ledge starts a fall from fJumpPow 0.
        If GrndLeft Or GrndRight Then
            NoGround = False
            IsJump = False
            fJumpPow = 0
            fJumpForward = 0
            TempY = Fix(TempY / CHIPSIZE) * CHIPSIZE
        Else
            NoGround = True
            IsJump = True
        End If

        If IsJump = True Then
            ' Hitting a block overhead ends both the rise and the forward drift, so she falls from
            ' the next frame.
            If UpLeft Or UpRight Then
                fJumpPow = 0
                fJumpForward = 0
            End If
        End If

        If IsJump = False Then
            ' A jump starts only from the ground, at JUMP_POWER, and takes a forward speed of 2,
            ' or 4 with dash, from the held direction. If both directions are held, Right wins
            ' because it is assigned last.
            If vJoy.GetTrig(JumpBtn) = DTRUE And NoGround = False Then
                PlaySE(SE_JUMP)
                IsJump = True
                fJumpPow = JUMP_POWER
                If vJoy.Left = DTRUE Then
                    fJumpForward = -1 * 2 * vDashMode
                End If

                If vJoy.Right = DTRUE Then
                    fJumpForward = 2 * vDashMode
                End If
            End If
        End If

        X = TempX
        Y = TempY

        ' The door test uses the cell under her top-left corner. The new Func takes effect next
        ' frame, so the rest of GameMain still runs this frame; the clear screen then lasts 900
        ' frames.
        If Chip(CInt(Fix(X / CHIPSIZE)), CInt(Fix(Y / CHIPSIZE))) = 2 Then
            SetSceneTimer(250 * 3 + 150)
            StopBGM(BGM_GAME)
            PlayBGM(BGM_CLEAR, False)
            Func = FUNC_CLEAR
        End If
        ' Needles are tested at the cell just below her bottom-left corner.
        If Chip(CInt(Fix(X / CHIPSIZE)), CInt(Fix((Y + Height) / CHIPSIZE))) = 3 Then
            GoGameOver()
        End If

        If fInvinsible > 0 Then
            fInvinsible -= 1
        End If
    End Sub

    Public Sub CheckBlock(pTempX As Double, pTempY As Double)
        UpLeft = CheckBlockSub(pTempX, pTempY, 1)
        UpRight = CheckBlockSub(pTempX + (Width - 1), pTempY, 0)
        DownLeft = CheckBlockSub(pTempX, pTempY + (Height - 1), 1)
        DownRight = CheckBlockSub(pTempX + (Width - 1), pTempY + (Height - 1), 0)
        GrndLeft = CheckBlockSub(X, pTempY + Height, 1)
        GrndRight = CheckBlockSub(X + (Width - 1), pTempY + Height, 0)
    End Sub

    Public Function CheckBlockSub(pX As Double, pY As Double, pPos As Integer) As Boolean
        Dim tX As Integer = CInt(Int(pX / CHIPSIZE))
        Dim tY As Integer = CInt(Fix(pY / CHIPSIZE))
        If Chip(tX, tY) = 1 Then
            CheckBlockSub = True
        Else
            CheckBlockSub = False
        End If
    End Function

    Public Sub Damage()
        PlaySE(SE_DAMAGE)
        fPow -= 1
        ' When HP reaches 0 no invincibility is granted; otherwise 60 frames follow, one second at
        ' 60 frames per second.
        If fPow <= 0 Then
            GoGameOver()
        Else
            fInvinsible = 10 * 6
        End If
    End Sub

    ReadOnly Property IsInvinsible() As Boolean
        Get
            If fInvinsible > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ReadOnly Property HP() As Integer
        Get
            Return fPow
        End Get
    End Property


End Class
