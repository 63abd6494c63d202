''' <summary>
''' Keeps a fixed pool of ghost slots, where Nothing marks a free slot. GhostCreate fills the slot
''' chosen by GhostID, and GhostMain moves and then draws every occupied slot once per frame. The
''' array holds GHOST_MAX + 1 entries, but creation, movement and drawing use only indices 0 to
''' GHOST_MAX - 1.
''' </summary>
Module GhostModule
    Private oGhost(GHOST_MAX) As Ghost

    Public Sub GhostCreate(pX As Double, pY As Double, pDir As Integer)
        ' When every slot is taken, GhostID returns -1 and the ghost is simply not created.
        Dim id As Integer = GhostID()
        If id <> -1 Then
            oGhost(id) = New Ghost(pX, pY, pDir)
        End If
    End Sub

    Public Sub GhostMain()
        GhostMove()
        GhostDraw()
    End Sub

    Public Sub GhostMove()
        For id As Integer = 0 To GHOST_MAX - 1
            If GhostExists(id) Then
                oGhost(id).MoveEx()
            End If
        Next
    End Sub

    Public Sub GhostDraw()
        For id As Integer = 0 To GHOST_MAX - 1
            If GhostExists(id) Then
                oGhost(id).DrawEx()
            End If
        Next
    End Sub

    Public Sub GhostErase(pid As Integer)
        oGhost(pid) = Nothing
    End Sub

    Public Sub GhostClear()
        ' Runs to GHOST_MAX inclusive, so the extra last array entry is cleared too.
        For id As Integer = 0 To GHOST_MAX
            GhostErase(id)
        Next
    End Sub

    Public Function GhostExists(pid As Integer) As Boolean
        If (oGhost(pid) Is Nothing) = False Then
            GhostExists = True
        Else
            GhostExists = False
        End If
    End Function

    Public Function GhostID() As Integer
        ' The loop does not stop at the first match, so the highest free index wins; with slots 0
        ' and 5 free, the answer is 5.
        Dim ans As Integer = -1
        For id As Integer = 0 To GHOST_MAX - 1
            If GhostExists(id) = False Then
                ans = id
            End If
        Next
        Return ans
    End Function

    Public Function getGhost(pid As Integer) As Ghost
        Return oGhost(pid)
    End Function

End Module
