''' <summary>
''' Holds one reading of the controller as integers compared against DTRUE: four directions, Start,
''' and eight numbered trigger buttons. The shown readers get it from Stick() each frame and query
''' Left, Right, Start, and GetTrig with the DashBtn and JumpBtn indices. The constructor zeroes
''' everything, so an unset field reads as not pressed.
''' </summary>
Public Class JoyPadInfo
    Private fUp As Integer
    Private fDown As Integer
    Private fRight As Integer
    Private fLeft As Integer
    ''' <summary>
    ''' Indices run 0 to 7; GetTrig or SetTrig with any other button number throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private fTrigger(7) As Integer
    Private fStart As Integer

    Public Sub New()
        fUp = 0
        fDown = 0
        fRight = 0
        fLeft = 0
        For id As Integer = 0 To 7
            fTrigger(id) = 0
        Next
        fStart = 0
    End Sub

    Public Function GetTrig(pBtn As Integer) As Integer
        Return fTrigger(pBtn)
    End Function

    ''' <summary>
    ''' Leaving out pVal writes 0, which clears the button.
    ''' </summary>
    Public Sub SetTrig(pBtn As Integer, Optional pVal As Integer = 0)
        fTrigger(pBtn) = pVal
    End Sub

    Public Property Up As Integer
        Get
            Return fUp
        End Get
        Set(value As Integer)
            fUp = value
        End Set
    End Property

    Public Property Down As Integer
        Get
            Return fDown
        End Get
        Set(value As Integer)
            fDown = value
        End Set
    End Property

    Public Property Left As Integer
        Get
            Return fLeft
        End Get
        Set(value As Integer)
            fLeft = value
        End Set
    End Property

    Public Property Right As Integer
        Get
            Return fRight
        End Get
        Set(value As Integer)
            fRight = value
        End Set
    End Property

    Public Property Start As Integer
        Get
            Return fStart
        End Get
        Set(value As Integer)
            fStart = value
        End Set
    End Property

End Class
