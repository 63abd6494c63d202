''' <summary>
''' Loads image handles and hands them out by index. Chip indices 1 to 3 match the digits stored in
''' the map. Character indices 0 and 1 are Merry facing right and left; 2 and 3 are the ghost,
''' chosen by 2 + fDir.
''' </summary>
Module MaterialModule
    Private hndMap(3) As Integer
    Private hndChara(3) As Integer

    Public Sub LoadChipGraph()
        hndMap(1) = mLoadGraph("m\block.png")
        hndMap(2) = mLoadGraph("m\door.bmp")
        hndMap(3) = mLoadGraph("m\needle.png")
    End Sub

    Public Sub LoadCharaGraph()
        mSetTransColor(0, 0, 0) 'いらない
        hndChara(0) = mLoadGraph("m\sm_MaryR.bmp")
        hndChara(1) = mLoadGraph("m\sm_MaryL.bmp")
        hndChara(2) = mLoadGraph("m\sm_GhostR.bmp")
        hndChara(3) = mLoadGraph("m\sm_GhostL.bmp")
    End Sub

    Public Function ChipHandle(pid As Integer) As Integer
        Return hndMap(pid)
    End Function

    Public Function CharaHandle(pid As Integer) As Integer
        Return hndChara(pid)
    End Function
End Module
