Imports System.IO

''' <summary>
''' The game's settings, read once from config.ini in the working folder: Key=Value lines for
''' WindowMode, Title, FPS, ShowFPS, JumpBtn and DashBtn.
''' </summary>
Module ConfigModule
    Private vFPS As Integer = 60
    Private vShowFPS As Integer = DFALSE
    ''' <summary>
    ''' Pad triggers 0 to 7 used to jump and to dash.
    ''' </summary>
    Public JumpBtn As Integer = 0
    Public DashBtn As Integer = 1

    Public Sub ReadConfig()
        For Each vLine As String In File.ReadAllLines("config.ini")
            Dim vPair() As String = vLine.Split(New Char() {"="c}, 2)
            If vPair.Length = 2 Then
                Dim vValue As String = vPair(1).Trim()
                Select Case vPair(0).Trim()
                    Case "WindowMode"
                        WindowMode = CInt(Val(vValue))
                    Case "Title"
                        sTitle = vValue
                    Case "FPS"
                        vFPS = CInt(Val(vValue))
                    Case "ShowFPS"
                        vShowFPS = CInt(Val(vValue))
                    Case "JumpBtn"
                        JumpBtn = CInt(Val(vValue))
                    Case "DashBtn"
                        DashBtn = CInt(Val(vValue))
                End Select
            End If
        Next
    End Sub

    Public Function FPS() As Integer
        Return vFPS
    End Function

    ''' <summary>
    ''' DTRUE draws the measured frame rate at the bottom left.
    ''' </summary>
    Public Function ShowFPS() As Integer
        Return vShowFPS
    End Function
End Module
