''' <summary>
''' Damages Merry when her bounding box overlaps the box of any live ghost while she is not
''' invincible.
''' </summary>
Module HitCheckModule
    Public Sub HitCheck()
        For id As Integer = 0 To GHOST_MAX - 1
            If GhostExists(id) Then
                Dim objM As Sprite = GetMerry()
                Dim objG As Sprite = getGhost(id)
                ' Checked again for each ghost: once Merry.Damage starts the invincibility
                ' countdown, later ghosts in the same pass are skipped.
                If (getInvinsible() = False) Then
                    If IsHit(objM, objG) Then
                        MerryDamage()
                    End If
                End If
            End If
        Next
    End Sub

    Public Function IsHit(pObjM As Sprite, pObjG As Sprite) As Boolean
        Dim ML As Double = pObjM.X
        Dim MR As Double = pObjM.X + pObjM.Width
        Dim MU As Double = pObjM.Y
        Dim MD As Double = pObjM.Y + pObjM.Height
        Dim GL As Double = pObjG.X
        Dim GR As Double = pObjG.X + pObjG.Width
        Dim GU As Double = pObjG.Y
        Dim GD As Double = pObjG.Y + pObjG.Height

        ' Comparisons are strict, so boxes that only share an edge do not hit. Example: Merry at X
        ' 0 with width 32 and a ghost at X 32 give MR 32, which is not greater than GL 32.
        If ML < GR And MU < GD And MR > GL And MD > GU Then
            IsHit = True
        Else
            IsHit = False
        End If
    End Function

End Module
