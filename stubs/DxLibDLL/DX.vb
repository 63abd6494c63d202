' STAND-IN for the DX library's .NET wrapper (DxLibDLL.DX). The real library is a Windows renderer,
' sound and input library that cannot run here. This one holds only the members the game calls:
' one Windows Forms window drawn from a 640x480 back screen, images through System.Drawing, the
' keyboard read as pad 1, and sounds that are loaded and played in name only (no audio device).

''' <summary>
''' Shared members in the DX library's own names; constants keep the library's values.
''' </summary>
Public Class DX
    Public Const DX_SCREEN_BACK As Integer = -2
    Public Const DX_INPUT_KEY_PAD1 As Integer = &H1001
    Public Const KEY_INPUT_ESCAPE As Integer = &H1
    Public Const DX_PLAYTYPE_BACK As Integer = &H1
    Public Const DX_PLAYTYPE_LOOP As Integer = &H3

    Public Const PAD_INPUT_DOWN As Integer = &H1
    Public Const PAD_INPUT_LEFT As Integer = &H2
    Public Const PAD_INPUT_RIGHT As Integer = &H4
    Public Const PAD_INPUT_UP As Integer = &H8
    Public Const PAD_INPUT_1 As Integer = &H10
    Public Const PAD_INPUT_10 As Integer = &H2000

    ''' <summary>
    ''' Keys held in the window, kept by its KeyDown and KeyUp.
    ''' </summary>
    Public Shared ReadOnly HeldKeys As New HashSet(Of Keys)

    ''' <summary>
    ''' Key pad 1: the key at index i sets bit i, which is how the pad's bits run from PAD_INPUT_DOWN
    ''' to PAD_INPUT_10.
    ''' </summary>
    Private Shared ReadOnly PadKeys As Keys() = {Keys.Down, Keys.Left, Keys.Right, Keys.Up,
        Keys.Z, Keys.X, Keys.C, Keys.A, Keys.S, Keys.D, Keys.Q, Keys.W, Keys.Escape, Keys.Space}

    Private Shared fWindowMode As Integer
    Private Shared fWindow As Form
    Private Shared fClosed As Boolean
    Private Shared ReadOnly fBack As New Bitmap(640, 480)
    Private Shared ReadOnly fDraw As Graphics = Graphics.FromImage(fBack)
    Private Shared ReadOnly fFont As New Font(FontFamily.GenericSansSerif, 16, GraphicsUnit.Pixel)
    ''' <summary>
    ''' Leaves out the colour given to SetTransColor; black until then.
    ''' </summary>
    Private Shared ReadOnly fTrans As New ImageAttributes()
    ''' <summary>
    ''' Handle n is item n - 1, so that 0, like -1, is no handle, as in the library.
    ''' </summary>
    Private Shared ReadOnly fGraphs As New List(Of Bitmap)
    Private Shared ReadOnly fSounds As New List(Of String)

    Private Shared Function IsHandle(Of T)(items As List(Of T), handle As Integer) As Boolean
        Return handle >= 1 AndAlso handle <= items.Count
    End Function

    Shared Sub New()
        fTrans.SetColorKey(Color.Black, Color.Black)
    End Sub

    Public Shared Function ChangeWindowMode(flag As Integer) As Integer
        fWindowMode = flag
        Return 0
    End Function

    Public Shared Function DxLib_Init() As Integer
        fWindow = New Form With {.ClientSize = New Size(640, 480), .KeyPreview = True}
        If fWindowMode = 0 Then
            fWindow.FormBorderStyle = FormBorderStyle.None
            fWindow.WindowState = FormWindowState.Maximized
        End If
        AddHandler fWindow.KeyDown, Sub(sender, e) HeldKeys.Add(e.KeyCode)
        AddHandler fWindow.KeyUp, Sub(sender, e) HeldKeys.Remove(e.KeyCode)
        AddHandler fWindow.FormClosed, Sub(sender, e) fClosed = True
        fClosed = False
        fWindow.Show()
        Return 0
    End Function

    Public Shared Function DxLib_End() As Integer
        fWindow.Close()
        Return 0
    End Function

    Public Shared Function SetWindowText(windowText As String) As Integer
        fWindow.Text = windowText
        Return 0
    End Function

    ''' <summary>
    ''' Only the back screen is drawn to.
    ''' </summary>
    Public Shared Function SetDrawScreen(drawScreen As Integer) As Integer
        Return If(drawScreen = DX_SCREEN_BACK, 0, -1)
    End Function

    Public Shared Function ClearDrawScreen() As Integer
        fDraw.Clear(Color.Black)
        Return 0
    End Function

    Public Shared Function ScreenFlip() As Integer
        If fWindow Is Nothing OrElse fClosed Then Return -1
        Using g As Graphics = fWindow.CreateGraphics()
            g.DrawImage(fBack, fWindow.ClientRectangle)
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Returns -1 once the window has been closed.
    ''' </summary>
    Public Shared Function ProcessMessage() As Integer
        Application.DoEvents()
        Return If(fClosed, -1, 0)
    End Function

    Public Shared Function LoadGraph(fileName As String) As Integer
        Try
            fGraphs.Add(New Bitmap(fileName.Replace("\"c, "/"c)))
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IOException
            Return -1
        End Try
        Return fGraphs.Count
    End Function

    Public Shared Function GetGraphSize(grHandle As Integer, ByRef sizeX As Integer, ByRef sizeY As Integer) As Integer
        If Not IsHandle(fGraphs, grHandle) Then Return -1
        sizeX = fGraphs(grHandle - 1).Width
        sizeY = fGraphs(grHandle - 1).Height
        Return 0
    End Function

    Public Shared Function SetTransColor(red As Integer, green As Integer, blue As Integer) As Integer
        Dim transColor As Color = Color.FromArgb(red, green, blue)
        fTrans.SetColorKey(transColor, transColor)
        Return 0
    End Function

    ''' <summary>
    ''' With transFlag not 0, pixels of the colour given to SetTransColor are left out.
    ''' </summary>
    Public Shared Function DrawGraph(x As Integer, y As Integer, grHandle As Integer, transFlag As Integer) As Integer
        If Not IsHandle(fGraphs, grHandle) Then Return -1
        Dim graph As Bitmap = fGraphs(grHandle - 1)
        Dim place As New Rectangle(x, y, graph.Width, graph.Height)
        If transFlag = 0 Then
            fDraw.DrawImage(graph, place)
        Else
            fDraw.DrawImage(graph, place, 0, 0, graph.Width, graph.Height, GraphicsUnit.Pixel, fTrans)
        End If
        Return 0
    End Function

    Public Shared Function GetColor(red As Integer, green As Integer, blue As Integer) As Integer
        Return (red << 16) Or (green << 8) Or blue
    End Function

    Public Shared Function DrawString(x As Integer, y As Integer, text As String, color As Integer) As Integer
        Using brush As New SolidBrush(Drawing.Color.FromArgb(255, Drawing.Color.FromArgb(color)))
            fDraw.DrawString(text, fFont, brush, x, y)
        End Using
        Return 0
    End Function

    Public Shared Function CheckHitKey(keyCode As Integer) As Integer
        Return If(keyCode = KEY_INPUT_ESCAPE AndAlso HeldKeys.Contains(Keys.Escape), 1, 0)
    End Function

    ''' <summary>
    ''' Only DX_INPUT_KEY_PAD1, the keyboard as pad 1, is read.
    ''' </summary>
    Public Shared Function GetJoypadInputState(inputType As Integer) As Integer
        Dim state As Integer = 0
        For i As Integer = 0 To PadKeys.Length - 1
            If HeldKeys.Contains(PadKeys(i)) Then state = state Or (1 << i)
        Next
        Return state
    End Function

    Public Shared Function LoadSoundMem(fileName As String) As Integer
        If Not File.Exists(fileName.Replace("\"c, "/"c)) Then Return -1
        fSounds.Add(fileName)
        Return fSounds.Count
    End Function

    ''' <summary>
    ''' There is no audio device: a loaded sound plays and stops in name only.
    ''' </summary>
    Public Shared Function PlaySoundMem(soundHandle As Integer, playType As Integer) As Integer
        Return If(IsHandle(fSounds, soundHandle), 0, -1)
    End Function

    Public Shared Function StopSoundMem(soundHandle As Integer) As Integer
        Return If(IsHandle(fSounds, soundHandle), 0, -1)
    End Function
End Class
