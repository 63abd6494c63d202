Imports DxLibDLL

''' <summary>
''' The game's thin calls onto DX, and the pad read once a frame.
''' </summary>
Module DxLibModule
    Public Function mLoadGraph(pPath As String) As Integer
        Return DX.LoadGraph(pPath)
    End Function

    ''' <summary>
    ''' Callers pass True/False or DTRUE/DFALSE; any value but 0 draws with the transparent colour
    ''' left out.
    ''' </summary>
    Public Sub mDrawGraph(pX As Integer, pY As Integer, pHandle As Integer, pTrans As Integer)
        DX.DrawGraph(pX, pY, pHandle, pTrans)
    End Sub

    Public Sub mSetTransColor(pR As Integer, pG As Integer, pB As Integer)
        DX.SetTransColor(pR, pG, pB)
    End Sub

    Public Function mGetColor(pR As Integer, pG As Integer, pB As Integer) As Integer
        Return DX.GetColor(pR, pG, pB)
    End Function

    Public Sub mDrawString(pX As Integer, pY As Integer, pText As String, pColor As Integer)
        DX.DrawString(pX, pY, pText, pColor)
    End Sub

    Public Function mLoadSound(pPath As String) As Integer
        Return DX.LoadSoundMem(pPath)
    End Function

    Public Sub mPlaySound(pHandle As Integer, pPlayType As Integer)
        DX.PlaySoundMem(pHandle, pPlayType)
    End Sub

    Public Sub mStopSound(pHandle As Integer)
        DX.StopSoundMem(pHandle)
    End Sub

    ''' <summary>
    ''' This frame's pad: the four directions, buttons 1 to 8 as triggers 0 to 7, and button 10 as
    ''' Start. Button 9 is Esc, which quits (CheckQuit), so it is not Start.
    ''' </summary>
    Public Function Stick() As JoyPadInfo
        Dim vPad As Integer = DX.GetJoypadInputState(DX.DX_INPUT_KEY_PAD1)
        Dim vJoy As New JoyPadInfo
        vJoy.Up = PadFlag(vPad, DX.PAD_INPUT_UP)
        vJoy.Down = PadFlag(vPad, DX.PAD_INPUT_DOWN)
        vJoy.Left = PadFlag(vPad, DX.PAD_INPUT_LEFT)
        vJoy.Right = PadFlag(vPad, DX.PAD_INPUT_RIGHT)
        For id As Integer = 0 To 7
            vJoy.SetTrig(id, PadFlag(vPad, DX.PAD_INPUT_1 << id))
        Next
        vJoy.Start = PadFlag(vPad, DX.PAD_INPUT_10)
        Return vJoy
    End Function

    Private Function PadFlag(pPad As Integer, pBit As Integer) As Integer
        If (pPad And pBit) <> 0 Then
            Return DTRUE
        End If
        Return DFALSE
    End Function
End Module
