''' <summary>
''' MNG playback through libmng: the clip is read into libmng, which composes each frame on a BGRA
''' canvas and asks for a timer between frames; DrawNewFrame advances when that timer is due and
''' draws the canvas into a device context.
''' </summary>
Module Functions

    ''' <summary>
    ''' Status that mng_display and mng_display_resume return while libmng waits on a timer; once
    ''' playing starts, DrawNewFrame treats any other status as the end of the clip.
    ''' </summary>
    Private Const MNG_NEEDTIMERWAIT As Integer = 15
    ''' <summary>
    ''' Asks libmng for 4 bytes per pixel in blue, green, red, alpha order, the layout that the
    ''' Format32bppPArgb bitmap in NewCanvas reads from the same memory.
    ''' </summary>
    Private Const MNG_CANVAS_BGRA8_PM As Integer = &H9001

    Private Delegate Function MemAllocProc(ByVal size As IntPtr) As IntPtr
    Private Delegate Sub MemFreeProc(ByVal ptr As IntPtr, ByVal size As IntPtr)
    Private Delegate Function StreamProc(ByVal hMng As IntPtr) As Boolean
    Private Delegate Function ReadDataProc(ByVal hMng As IntPtr, ByVal buf As IntPtr, ByVal size As Integer, ByRef read As Integer) As Boolean
    Private Delegate Function HeaderProc(ByVal hMng As IntPtr, ByVal width As Integer, ByVal height As Integer) As Boolean
    Private Delegate Function CanvasLineProc(ByVal hMng As IntPtr, ByVal line As Integer) As IntPtr
    Private Delegate Function RefreshProc(ByVal hMng As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
    Private Delegate Function TickProc(ByVal hMng As IntPtr) As Integer
    Private Delegate Function TimerProc(ByVal hMng As IntPtr, ByVal msecs As Integer) As Boolean

    Private Declare Function calloc Lib "libc.so.6" (ByVal count As IntPtr, ByVal size As IntPtr) As IntPtr
    Private Declare Sub free Lib "libc.so.6" (ByVal ptr As IntPtr)

    Private Declare Function mng_initialize Lib "libmng.so.1" (ByVal userdata As IntPtr, ByVal memalloc As MemAllocProc, ByVal memfree As MemFreeProc, ByVal trace As IntPtr) As IntPtr
    Private Declare Function mng_reset Lib "libmng.so.1" (ByVal hMng As IntPtr) As Integer
    Private Declare Function mng_setcb_openstream Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal proc As StreamProc) As Integer
    Private Declare Function mng_setcb_closestream Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal proc As StreamProc) As Integer
    Private Declare Function mng_setcb_readdata Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal proc As ReadDataProc) As Integer
    Private Declare Function mng_setcb_processheader Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal proc As HeaderProc) As Integer
    Private Declare Function mng_setcb_getcanvasline Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal proc As CanvasLineProc) As Integer
    Private Declare Function mng_setcb_refresh Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal proc As RefreshProc) As Integer
    Private Declare Function mng_setcb_gettickcount Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal proc As TickProc) As Integer
    Private Declare Function mng_setcb_settimer Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal proc As TimerProc) As Integer
    Private Declare Function mng_set_canvasstyle Lib "libmng.so.1" (ByVal hMng As IntPtr, ByVal style As Integer) As Integer
    Private Declare Function mng_read Lib "libmng.so.1" (ByVal hMng As IntPtr) As Integer
    Private Declare Function mng_display Lib "libmng.so.1" (ByVal hMng As IntPtr) As Integer
    Private Declare Function mng_display_resume Lib "libmng.so.1" (ByVal hMng As IntPtr) As Integer
    Private Declare Function mng_display_freeze Lib "libmng.so.1" (ByVal hMng As IntPtr) As Integer

    Private hMng As IntPtr
    ' libmng keeps only the function pointers, so the delegates live as long as the handle.
    Private callbacks As New List(Of [Delegate])
    Private videoFile As String
    Private stream As IO.FileStream
    Private canvasPin As GCHandle
    Private frame As Bitmap
    ' Where a frame is composed before it goes to the screen; kept while the size stays.
    Private buffer As Bitmap
    ' Square until a clip's header is read, so that an aspect can be taken with no clip open.
    Private videoSize As New Size(1, 1)
    Private status As Integer
    ''' <summary>
    ''' Environment.TickCount value at which libmng's pending timer expires, written by the settimer
    ''' callback.
    ''' </summary>
    Private due As Integer
    ''' <summary>
    ''' Milliseconds left on that timer when paused; negative if it was already overdue.
    ''' </summary>
    Private pausedLeft As Integer
    Private playing, paused, complete As Boolean

    Public Sub InitializeVideoPlayer()
        ' A second call returns here, so the handle and its callbacks are set up only once.
        If hMng <> IntPtr.Zero Then Exit Sub
        ' With a count of 1, each allocation is size bytes, already zeroed; the size libmng passes
        ' to memfree is not used.
        Dim memalloc As MemAllocProc = Function(size) calloc(New IntPtr(1), size)
        Dim memfree As MemFreeProc = Sub(ptr, size) free(ptr)
        Dim openstream As StreamProc = Function(h)
                                           ' Opens whatever path OpenVideo stored, so videoFile
                                           ' must be set before mng_read runs.
                                           stream = IO.File.OpenRead(videoFile)
                                           Return True
                                       End Function
        Dim closestream As StreamProc = Function(h)
                                            stream.Close()
                                            Return True
                                        End Function
        Dim readdata As ReadDataProc = Function(h As IntPtr, buf As IntPtr, size As Integer, ByRef read As Integer)
                                           ' Reads into a managed array of the requested size and
                                           ' copies only the bytes actually read; at the end of
                                           ' the file read is 0 and True is still returned.
                                           Dim bytes(size - 1) As Byte
                                           read = stream.Read(bytes, 0, size)
                                           Marshal.Copy(bytes, 0, buf, read)
                                           Return True
                                       End Function
        Dim processheader As HeaderProc = AddressOf NewCanvas
        ' Row line starts line × width × 4 bytes into the pinned buffer, so in a 64-pixel-wide
        ' clip row 2 starts at byte 512. The width comes from NewCanvas, so the header must be
        ' processed first.
        Dim getcanvasline As CanvasLineProc = Function(h, line) canvasPin.AddrOfPinnedObject() + line * videoSize.Width * 4
        ' Nothing is pushed to the screen here; DrawNewFrame reads the canvas through frame on its
        ' own schedule.
        Dim refresh As RefreshProc = Function(h, x, y, width, height) True
        Dim gettickcount As TickProc = Function(h) Environment.TickCount
        ' Turns libmng's relative delay into an absolute due time: at TickCount 1000, a 250 ms
        ' delay gives due 1250.
        Dim settimer As TimerProc = Function(h, msecs)
                                        due = Environment.TickCount + msecs
                                        Return True
                                    End Function
        callbacks.AddRange({memalloc, memfree, openstream, closestream, readdata, processheader, getcanvasline, refresh, gettickcount, settimer})

        hMng = mng_initialize(IntPtr.Zero, memalloc, memfree, IntPtr.Zero)
        mng_setcb_openstream(hMng, openstream)
        mng_setcb_closestream(hMng, closestream)
        mng_setcb_readdata(hMng, readdata)
        mng_setcb_processheader(hMng, processheader)
        mng_setcb_getcanvasline(hMng, getcanvasline)
        mng_setcb_refresh(hMng, refresh)
        mng_setcb_gettickcount(hMng, gettickcount)
        mng_setcb_settimer(hMng, settimer)
        mng_set_canvasstyle(hMng, MNG_CANVAS_BGRA8_PM)
    End Sub

    ''' <summary>
    ''' Header callback: pins a fresh buffer of width × height × 4 bytes (9216 for 64 × 36) and
    ''' wraps it in frame with a stride of width × 4, so the canvas rows and the bitmap share
    ''' memory.
    ''' </summary>
    Private Function NewCanvas(ByVal h As IntPtr, ByVal width As Integer, ByVal height As Integer) As Boolean
        ' The bitmap is disposed before the buffer it points into is unpinned.
        If canvasPin.IsAllocated Then frame.Dispose() : canvasPin.Free()
        canvasPin = GCHandle.Alloc(New Byte(width * height * 4 - 1) {}, GCHandleType.Pinned)
        frame = New Bitmap(width, height, width * 4, Imaging.PixelFormat.Format32bppPArgb, canvasPin.AddrOfPinnedObject())
        videoSize = New Size(width, height)
        Return True
    End Function

    ''' <summary>
    ''' Reads the whole clip, so that its size is known; autoPlay also starts it.
    ''' </summary>
    Public Sub OpenVideo(ByVal file As String, ByVal hdc As IntPtr, ByVal autoPlay As Boolean)
        ' Resetting and clearing playing stops DrawNewFrame from resuming the previous clip while
        ' the new one is read.
        mng_reset(hMng)
        videoFile = file
        playing = False
        ' mng_read drives openstream, readdata and closestream, and the header it finds reaches
        ' NewCanvas, which sets videoSize.
        mng_read(hMng)
        If autoPlay Then StartVideo()
    End Sub

    ''' <summary>
    ''' Shows the open clip from its first frame; its own delays then pace DrawNewFrame.
    ''' </summary>
    Public Sub StartVideo()
        ' mng_display composes the first frame into the canvas, and its status tells DrawNewFrame
        ' whether a timer is pending.
        status = mng_display(hMng)
        playing = True
        paused = False
        complete = False
    End Sub

    Public Sub StopVideo()
        ' Only the playing flag gates DrawNewFrame, so the last composed frame is still drawn
        ' after this.
        mng_display_freeze(hMng)
        playing = False
    End Sub

    Public Sub PauseVideo()
        ' libmng is not touched; only the remaining delay is saved, so a due time of 5000 at
        ' TickCount 4800 leaves 200.
        pausedLeft = due - Environment.TickCount
        paused = True
    End Sub

    Public Sub PlayVideo()
        ' Rebases the saved delay on the current time: at TickCount 9000, the frame still waits
        ' 200 ms, until 9200.
        due = Environment.TickCount + pausedLeft
        paused = False
    End Sub

    Public Function IsPlaying() As Integer
        Return If(playing, 1, 0)
    End Function

    Public Function VideoComplete() As Integer
        Return If(complete, 1, 0)
    End Function

    Public Function GetVideoSize() As Size
        Return videoSize
    End Function

    ''' <summary>
    ''' Moves on to the next frame once the current one's delay has passed, then draws the frame
    ''' scaled to width x height over backColor (a Win32 colour).
    ''' </summary>
    Public Sub DrawNewFrame(ByVal hdc As IntPtr, ByVal width As Integer, ByVal height As Integer, ByVal backColor As Integer)
        ' Resumes only while playing and unpaused, with libmng waiting on a timer that is due;
        ' mng_display_resume composes the next frame and sets the following timer.
        If playing And Not paused And status = MNG_NEEDTIMERWAIT And Environment.TickCount - due >= 0 Then
            status = mng_display_resume(hMng)
        End If
        ' Once set, complete stays True until StartVideo clears it.
        If playing And status <> MNG_NEEDTIMERWAIT Then complete = True
        ' Nothing is drawn before the first header is read or into an empty area.
        If frame Is Nothing Or width < 1 Or height < 1 Then Exit Sub
        If buffer Is Nothing OrElse buffer.Size <> New Size(width, height) Then
            buffer?.Dispose()
            buffer = New Bitmap(width, height)
        End If
        ' Clearing and scaling happen off-screen, so the screen receives the finished image in one
        ' copy.
        Using g As Graphics = Graphics.FromImage(buffer), screen As Graphics = Graphics.FromHdc(hdc)
            g.Clear(ColorTranslator.FromWin32(backColor))
            ' Stretched to fill the whole area, with no aspect kept here: a 64 × 36 frame drawn
            ' into 32 × 18 is halved each way.
            g.DrawImage(frame, 0, 0, width, height)
            screen.DrawImageUnscaled(buffer, 0, 0)
        End Using
    End Sub

End Module
