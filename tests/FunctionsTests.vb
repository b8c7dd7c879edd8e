''' <summary>
''' The playback module on its own, drawing into a bitmap's device context.
''' </summary>
Public Class FunctionsTests

    <Fact>
    Public Sub PlaysFramesAtTheirDelaysHoldsWhilePausedAndCompletes()
        Using frame As New Bitmap(32, 18), g As Graphics = Graphics.FromImage(frame)
            Dim hdc = g.GetHdc()
            ' The colour drawn at the centre after n ms of drawing every 10 ms.
            Dim drawFor = Function(ms As Integer)
                              Dim start = Environment.TickCount
                              Do
                                  DrawNewFrame(hdc, 32, 18, 0)
                                  Threading.Thread.Sleep(10)
                              Loop While Environment.TickCount - start < ms
                              g.ReleaseHdc(hdc)
                              Dim c = frame.GetPixel(16, 9).ToArgb()
                              hdc = g.GetHdc()
                              Return c
                          End Function

            InitializeVideoPlayer()
            OpenVideo(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clips", "wide.mng"), hdc, False)
            Assert.Equal(New Size(64, 36), GetVideoSize())
            Assert.Equal(0, IsPlaying())
            StartVideo()
            Assert.Equal(Color.Red.ToArgb(), drawFor(150))
            Assert.Equal(Color.Lime.ToArgb(), drawFor(300))
            PauseVideo()
            Assert.Equal(Color.Lime.ToArgb(), drawFor(500))
            Assert.Equal(0, VideoComplete())
            PlayVideo()
            Assert.Equal(Color.Blue.ToArgb(), drawFor(400))
            Assert.Equal(1, VideoComplete())
            Assert.Equal(1, IsPlaying())
            StopVideo()
            Assert.Equal(0, IsPlaying())
            g.ReleaseHdc(hdc)
        End Using
    End Sub

End Class
