''' <summary>
''' Moves a ghost back and forth along one row and turns it around at blocks. It moves 1 pixel per
''' frame on the first lap and 2 on the second, through NowLoop. MoveEx makes a move, then probes
''' the four corners through CheckBlock. If a leading corner lands in a chip whose map value is 1,
''' it restores the saved position and flips fDir between 0 (rightward) and 1 (leftward). Assigning
''' Handle in the constructor also sets Width and Height, which the corner probes need.
''' </summary>
Public Class Ghost
    Inherits Sprite

    Private fDir As Integer
    Private UpLeft As Boolean
    Private UpRight As Boolean
    Private DownLeft As Boolean
    Private DownRight As Boolean
    '当たり判定に係る変数群

    Public Sub New(pX As Double, pY As Double, pDir As Integer)
        Handle = CharaHandle(2)
        X = pX
        Y = pY
        fDir = pDir
    End Sub

    Public Sub DrawEx()
        ' fDir 0 draws image 2 and fDir 1 draws image 3.
        ' Y is in map coordinates (row = Y / 32), so the draw adds the 62-pixel top offset.
        mDrawGraph(CInt(X), CInt(GAME_TOP + Y), CharaHandle(2 + fDir), True)
    End Sub

    Public Sub MoveEx()
        ' Saved so that a move into a block can be undone as a whole instead of being pushed back
        ' out.
        Dim TempX As Double = X
        Dim TempY As Double = Y

        If fDir = 0 Then
            Move(1 * NowLoop(), 0)
        Else
            Move(-1 * NowLoop(), 0)
        End If

        CheckBlock()
        Dim hFlg As Boolean = False

        ' Only the corners on the side it is heading toward count, so a block touching the
        ' trailing side does not turn it.
        If fDir = 0 Then
            If UpRight Or DownRight Then
                hFlg = True
            End If
        ElseIf fDir = 1 Then
            If UpLeft Or DownLeft Then
                hFlg = True
            End If
        End If

        If hFlg Then
            X = TempX
            Y = TempY
            fDir = 1 - fDir
        End If
    End Sub

    Public Sub CheckBlock()
        UpLeft = CheckBlockSub(X, Y)
        UpRight = CheckBlockSub(X + (Width - 1), Y)
        DownLeft = CheckBlockSub(X, Y + (Height - 1))
        DownRight = CheckBlockSub(X + (Width - 1), Y + (Height - 1))
        'オブジェクトの四隅がセルに衝突しているか
    End Sub

    Public Function CheckBlockSub(pX As Double, pY As Double) As Boolean
        ' Example: pX 70 gives column 70 / 32 → 2. X uses Int (floor) and Y uses Fix (truncation),
        ' which differ only for negative values.
        Dim tX As Integer = CInt(Int(pX / CHIPSIZE))
        Dim tY As Integer = CInt(Fix(pY / CHIPSIZE))
        If Chip(tX, tY) = 1 Then
            CheckBlockSub = True
        Else
            CheckBlockSub = False
        End If
    End Function
End Class
