' Base class for Merry and Ghost, holding position, size and image handle. Setting Handle asks
' DxLib for the image size, so Width and Height stay 0 until a handle is assigned. Move adds a
' velocity, then checks the box against the play area from (SCREEN_X, SCREEN_Y) to (640, 446).
' With Revise equal to DTRUE it clamps the box back inside; otherwise it sets Out.
Imports DxLibDLL

Public Class Sprite
    Private fHandle As Integer
    Private fX, fY, fW, fH As Double
    Private fRevise As Integer
    Private fOut As Integer

    Public Sub Draw()
        ' Draws at the raw X and Y with no GAME_TOP offset, unlike the subclasses' DrawEx methods.
        DX.DrawGraph(CInt(fX), CInt(fY), fHandle, DTRUE)
        '画像の表示座標を、Ｘ、Ｙに設定する。
    End Sub

    Public Sub Move(pVX As Double, pVY As Double)
        fX = fX + pVX
        fY = fY + pVY

        If fX < SCREEN_X Then
            If fRevise = DTRUE Then
                fX = SCREEN_X
            Else
                ' Out is set here and in the other edge checks but is not cleared anywhere in this
                ' class.
                fOut = DTRUE
            End If
        End If

        ' Example: a sprite 32 wide moved to X 620 overhangs 640, so with Revise set X becomes
        ' 608.
        If fX + fW > SCREEN_X + SCREEN_W Then
            If fRevise = DTRUE Then
                fX = SCREEN_X + SCREEN_W - fW
            Else
                fOut = DTRUE
            End If
        End If

        If fY < SCREEN_Y Then
            If fRevise = DTRUE Then
                fY = SCREEN_Y
            Else
                fOut = DTRUE
            End If
        End If

        If fY + fH > SCREEN_Y + SCREEN_H Then
            If fRevise = DTRUE Then
                fY = SCREEN_Y + SCREEN_H - fH
            Else
                fOut = DTRUE
            End If
        End If
    End Sub

    Property Handle() As Integer
        Get
            Return fHandle
        End Get
        Set(value As Integer)
            fHandle = value
            'Handle
            DX.GetGraphSize(fHandle, fW, fH)
            '画像サイズを取得
        End Set
    End Property

    Property X() As Double
        Get
            Return fX
        End Get
        Set(value As Double)
            fX = value
        End Set
    End Property

    Property Y() As Double
        Get
            Return fY
        End Get
        Set(value As Double)
            fY = value
        End Set
    End Property

    ReadOnly Property Width() As Double
        Get
            Return fW
        End Get
    End Property

    ReadOnly Property Height() As Double
        Get
            Return fH
        End Get
    End Property

    Property Revise() As Integer
        Get
            Return fRevise
        End Get
        Set(value As Integer)
            fRevise = value
        End Set
    End Property

    ReadOnly Property Out() As Integer
        Get
            Return fOut
        End Get
    End Property

End Class
