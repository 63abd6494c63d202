''' <summary>
''' Holds the single Merry and routes the game loop, the hit check and stage setup to it. Most
''' routines here dereference oMerry, so MerryCreate must run first. DrawInfo prints HP as a row of
''' ● characters, one per point, followed by the stage number.
''' </summary>
Module MerryModule
    Private oMerry As Merry

    ''' <summary>
    ''' The starting upward speed of a jump, in pixels per frame before the first decrement.
    ''' </summary>
    Public Const JUMP_POWER As Integer = 14
    Public Const JUMP_POWERMAX As Integer = 17

    ''' <summary>
    ''' These values also serve as the indices of Merry's right and left images.
    ''' </summary>
    Public Const DIR_RIGHT As Integer = 0
    Public Const DIR_LEFT As Integer = 1

    Public Sub MerryCreate()
        oMerry = New Merry(StartPow(), StartX(), StartY())
    End Sub

    Public Sub MerrySetPosition(pX As Double, pY As Double)
        oMerry.X = pX
        oMerry.Y = pY
    End Sub

    Public Sub MerryMain()
        MerryMove()
        MerryDraw()
    End Sub

    Public Sub MerryMove()
        oMerry.MoveEx()
    End Sub

    Public Sub MerryDraw()
        oMerry.DrawEx()
    End Sub

    Public Sub MerryDamage()
        oMerry.Damage()
    End Sub

    Public Function GetMerry() As Merry
        Return oMerry
    End Function

    Public Function getInvinsible() As Boolean
        Return oMerry.IsInvinsible
    End Function

    Public Sub DrawInfo()
        Dim hRed = mGetColor(255, 0, 0)
        Dim hWhite = mGetColor(255, 255, 255)
        mDrawString(0, 0, "HP", hRed)
        Dim vStr As String = New String("●"c, oMerry.HP)
        mDrawString(30, 0, vStr, hWhite)

        mDrawString(550, 0, "STAGE ", hRed)
        Dim sStage As String = Format(MapModule.Stage(), "0")
        mDrawString(610, 0, sStage, hWhite)
    End Sub

End Module
