''' <summary>
''' The playback module on its own, drawing into a bitmap's device context.
''' </summary>
Public Class FunctionsTests

    <Fact>
    Public Sub PlaysFramesAtTheirDelaysHoldsWhilePausedAndCompletes()
        ' shown gets the centre pixel after each drawing burst, and states gets the module's flags
        ' at the checkpoints below.
        Dim shown As New List(Of Integer), states As New List(Of Integer), size As Size
        Using frame As New Bitmap(32, 18), g As Graphics = Graphics.FromImage(frame)
            Dim hdc = g.GetHdc()
            ' Draws every 10 ms for ms, then notes the colour at the centre.
            Dim drawFor = Sub(ms As Integer)
                              Dim start = Environment.TickCount
                              Do
                                  DrawNewFrame(hdc, 32, 18, 0)
                                  Threading.Thread.Sleep(10)
                              Loop While Environment.TickCount - start < ms
                              ' The device context is released before the bitmap is read, then
                              ' taken again for the next burst.
                              g.ReleaseHdc(hdc)
                              shown.Add(frame.GetPixel(16, 9).ToArgb())
                              hdc = g.GetHdc()
                          End Sub

            InitializeVideoPlayer()
            OpenVideo(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clips", "wide.mng"), hdc, False)
            ' The size is already known after OpenVideo, before StartVideo.
            size = GetVideoSize()
            states.Add(IsPlaying())
            StartVideo()
            drawFor(150)
            drawFor(300)
            PauseVideo()
            drawFor(500)
            states.Add(VideoComplete())
            PlayVideo()
            drawFor(400)
            states.AddRange({VideoComplete(), IsPlaying()})
            StopVideo()
            states.Add(IsPlaying())
            g.ReleaseHdc(hdc)
        End Using
        Assert.Equal(New Size(64, 36), size)
        ' Red at 150 ms, lime at 450 ms, still lime after 500 ms paused, and blue after 400 ms
        ' more of playing.
        Assert.Equal({Color.Red.ToArgb(), Color.Lime.ToArgb(), Color.Lime.ToArgb(), Color.Blue.ToArgb()}, shown)
        ' IsPlaying stays 1 after the clip completes and falls to 0 only with StopVideo.
        Assert.Equal({0, 0, 1, 1, 0}, states)
    End Sub

End Class
