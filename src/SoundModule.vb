' Loads the music and sound effects into handle tables indexed by the BGM_ and SE_ constants, then
' plays or stops them by that index. LoadSound must run before any play or stop call.
Imports DxLibDLL

Module SoundModule
    Private bgmHnd(3) As Integer
    Private seHnd(2) As Integer

    Public Sub LoadSound()
        bgmHnd(BGM_TITLE) = mLoadSound("m\opening.mp3")
        bgmHnd(BGM_GAME) = mLoadSound("m\stage.mp3")
        bgmHnd(BGM_CLEAR) = mLoadSound("m\clear.mp3")
        bgmHnd(BGM_GAMEOVER) = mLoadSound("m\gameover.mp3")

        seHnd(SE_JUMP) = mLoadSound("m\jump.mp3")
        seHnd(SE_DAMAGE) = mLoadSound("m\damage.mp3")
    End Sub

    Public Sub PlayBGM(pID As Integer, pLoop As Boolean)
        ' Looping music restarts when it ends; DX_PLAYTYPE_BACK plays once in the background
        ' without blocking the frame loop.
        If pLoop Then
            mPlaySound(bgmHnd(pID), DX.DX_PLAYTYPE_LOOP)
        Else
            mPlaySound(bgmHnd(pID), DX.DX_PLAYTYPE_BACK)
        End If
    End Sub

    Public Sub StopBGM(pID As Integer)
        mStopSound(bgmHnd(pID))
    End Sub

    Public Sub PlaySE(pID As Integer)
        mPlaySound(seHnd(pID), DX.DX_PLAYTYPE_BACK)
    End Sub
End Module
