Namespace FPSControl
    ''' <summary>
    ''' Holds each frame to 1000 / TargetFPS milliseconds and measures the real frame rate.
    ''' </summary>
    Public Class FPSCtrl
        Private ReadOnly fWatch As Stopwatch = Stopwatch.StartNew()
        ''' <summary>
        ''' Start times of the last frames, in milliseconds; FPS is averaged over them.
        ''' </summary>
        Private ReadOnly fStarts As New Queue(Of Double)
        Private ReadOnly fSample As Integer
        ''' <summary>
        ''' When the next frame is due. Kept as a running sum, so rounding the sleeps to whole
        ''' milliseconds does not drift the rate.
        ''' </summary>
        Private fNext As Double
        Private fFPS As Double

        Public Property TargetFPS As Integer

        Public Sub New(pTargetFPS As Integer, pSample As Integer)
            TargetFPS = pTargetFPS
            fSample = pSample
        End Sub

        ''' <summary>
        ''' Called at the top of each frame.
        ''' </summary>
        Public Sub Update()
            Dim vNow As Double = fWatch.Elapsed.TotalMilliseconds
            fStarts.Enqueue(vNow)
            If fStarts.Count > fSample Then
                fStarts.Dequeue()
            End If
            If fStarts.Count > 1 Then
                fFPS = (fStarts.Count - 1) * 1000 / (vNow - fStarts.Peek())
            End If
        End Sub

        ''' <summary>
        ''' Sleeps out what the frame has not used. A frame that ran late starts the count again
        ''' instead of hurrying the frames after it.
        ''' </summary>
        Public Sub Wait()
            fNext += 1000 / TargetFPS
            Dim vLeft As Double = fNext - fWatch.Elapsed.TotalMilliseconds
            If vLeft > 0 Then
                Threading.Thread.Sleep(CInt(vLeft))
            Else
                fNext = fWatch.Elapsed.TotalMilliseconds
            End If
        End Sub

        Public ReadOnly Property FPS As Double
            Get
                Return fFPS
            End Get
        End Property
    End Class
End Namespace
