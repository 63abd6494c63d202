' Owns the stage state: the stage number, the lap counter, and the starting data read from text
' files. StageInit calls MapLoad to fill sMapData from a 20 by 12 grid of characters, then
' ReadPosition to place Merry and create the ghosts. DrawMap, Chip and the collision code then
' read that grid, with Val of each character giving the chip type.
Imports System.IO

Module MapModule
    Private vStage As Integer
    Private vLoop As Integer
    Private vPow As Integer
    Private vPosX As Integer
    Private vPosY As Integer


    Public Sub MapLoad()
        ' Stage 3 reads ".\03.txt" from the working directory; if the file is missing, the
        ' StreamReader constructor throws.
        Dim vPath As String = ".\" & Format(vStage, "00") & ".txt"

        Dim MapFile As New StreamReader(vPath)

        Dim x, y As Integer
        For y = 0 To 11
            Dim vStr = MapFile.ReadLine
            For x = 0 To 19
                ' Character x + 1 of line y becomes column x; a short line leaves the trailing
                ' cells as empty strings, which Chip reads as 0.
                sMapData(x, y) = Mid(vStr, x + 1, 1)
            Next
        Next

        MapFile.Close()
    End Sub

    Public Sub DrawMap()

        Dim vNum As Integer

        For y As Integer = 0 To 11
            For x As Integer = 0 To 19
                ' "0" cells are empty space; other digits index the chip images loaded in
                ' MaterialModule.
                If sMapData(x, y) <> "0" Then
                    vNum = CInt(Val(sMapData(x, y)))
                    mDrawGraph(x * CHIPSIZE, (GAME_TOP + (y * CHIPSIZE)), ChipHandle(vNum), False)
                End If
            Next
        Next

    End Sub

    Public Function Chip(pX As Integer, pY As Integer) As Integer
        ' Example: a cell holding "1" gives 1, the block value the collision code tests for. There
        ' is no bounds check here, so callers must pass cells inside the array.
        Return CInt(Val(sMapData(pX, pY)))
    End Function

    Public Sub ResetStage()
        vLoop = 1
        vStage = 1
    End Sub

    ''' <summary>
    ''' After stage 7, play returns to stage 1 with lap 2, which doubles ghost speed through
    ''' NowLoop.
    ''' </summary>
    Public Sub NextStage()
        vStage += 1
        If vStage > 7 Then
            vLoop = 2
            vStage = 1
        End If
    End Sub

    Public Function Stage() As Integer
        Return vStage
    End Function

    Public Sub ReadPosition()
        Dim sFileData(2) As String

        Dim vPath As String = "pos" & Format(vStage, "00") & ".txt"
        Dim FileData As StreamReader
        FileData = New StreamReader(vPath)
        Dim vData As String

        vData = FileData.ReadLine
        Dim vElement() As String
        ' The first line is "pow,x,y", with Merry's start position given in cells and converted to
        ' pixels; for example, "5,2,9" puts her at 64, 288.
        vElement = vData.Split(","c)

        '----プレイヤー座標設定----------------------------------------------------------
        vPow = CInt(Val(vElement(0)))
        vPosX = CInt(Val(vElement(1)) * CHIPSIZE)
        vPosY = CInt(Val(vElement(2)) * CHIPSIZE)
        MerrySetPosition(vPosX, vPosY)
        '----ゴースト設置-------------------------------------------------------------
        vData = FileData.ReadLine
        ' The second line is the ghost count, where "0" means none. Otherwise that many "x,y,dir"
        ' lines follow, in cells, with dir 0 walking right and 1 walking left.
        If vData <> "0" Then
            Dim vInt As Integer = CInt(Val(vData))
            For vCnt As Integer = 1 To vInt
                vData = FileData.ReadLine
                Dim vArray() As String
                vArray = vData.Split(","c)
                Dim gX As Double = Val(vArray(0)) * CHIPSIZE
                Dim gY As Double = Val(vArray(1)) * CHIPSIZE
                Dim gD As Integer = CInt(Val(vArray(2)))

                GhostCreate(gX, gY, gD)
            Next
        End If
        '----------------------------------------------------------------------------
        FileData.Close()
    End Sub


    Public Function StartPow() As Integer
        Return vPow
    End Function

    Public Function StartX() As Integer
        Return vPosX
    End Function

    Public Function StartY() As Integer
        Return vPosY
    End Function

    Public Function NowLoop() As Integer
        Return vLoop
    End Function
End Module
