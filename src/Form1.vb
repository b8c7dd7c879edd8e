' Plays MNG animation files with an optional MP3 soundtrack, using a polled, hand-drawn toolbar.
' The constructor runs the whole playback loop itself. It draws frames into Pic_MNG through a
' device context, calls docontrols about every 18 ms to move the slider and read the mouse, and
' pumps messages with Application.DoEvents. Shared state (Playstate, Filename, runningtime,
' totalrunningtime, HasRan) links event handlers to that loop: LblOpen_Click sets Open, dropped
' files set Dragged, the timer increments runningtime, and the loop reacts to each change. Main
' sets the command-line switches before constructing the form, because the constructor reads them.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports MNGer.BassLib2
Imports System.io
Imports System.Windows.Forms
Imports System.Text


Public Class Form1
    Implements IMessageFilter

    ''' <summary>
    ''' BASS wrapper used for audio init, soundtrack stream creation and channel pause, play and
    ''' stop.
    ''' </summary>
    Private bs As New Bass
    ''' <summary>
    ''' Handle of the current soundtrack stream; StartVideo stops and frees it before assigning a
    ''' new one.
    ''' </summary>
    Private soundtrackStream As Integer
    ''' <summary>
    ''' Device context of Pic_MNG, taken once in New and handed to OpenVideo and DrawNewFrame;
    ''' released through g.ReleaseHdc when playback ends.
    ''' </summary>
    Private hdc As IntPtr
    ''' <summary>
    ''' Registers the window with the shell so dropped files arrive as WM_DROPFILES, which
    ''' PreFilterMessage handles; the WinForms drag events below stay empty.
    ''' </summary>
    Private Declare Function DragAcceptFiles& Lib "shell32.dll" (ByVal hwnd As IntPtr, ByVal accept As Boolean)

    ''' <summary>
    ''' With index -1 it returns the number of dropped files; with a real index it copies that
    ''' file's path into the buffer, up to fnsize characters.
    ''' </summary>
    Private Declare Function DragQueryFile Lib "shell32.dll" ( _
            ByVal hdrop As IntPtr, _
            ByVal ifile As Int32, _
            ByVal fname As StringBuilder, _
            ByVal fnsize As Int32) As Int32

    ''' <summary>
    ''' Releases the drop handle once every path has been read.
    ''' </summary>
    Private Declare Sub DragFinish Lib "Shell32.dll" (ByVal hdrop As IntPtr)

    Public Const WM_DROPFILES As Integer = 563

    ''' <summary>
    ''' Stopped is set before Close so the frame loop and the idle loop in New, which test Playstate
    ''' and Me.Created, both end.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Playstate = Type_PlayState.Stopped
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Polls the cursor and left button instead of using control events, because it runs inside
    ''' New's own loops. It moves the slider, shows exactly one toolbar image for the current state
    ''' and hover, and acts on clicks. While hovering a button, LastKeyPressed alternates: one call
    ''' tests the click, sets the flag and exits early; the next call skips the test and clears the
    ''' flag at the end.
    ''' </summary>
    Public Sub docontrols()
        Dim buttonUnderMouse As Integer

        If FullScreen = True Then Exit Sub
        MousePosX = Cursor.Position.X
        MousePosY = Cursor.Position.Y

        If Playstate = Type_PlayState.Playing Then
            ' totalrunningtime is known only after one full play (HasRan), so until then the
            ' slider just creeps one pixel per call and wraps at the right edge.
            If HasRan = False OrElse totalrunningtime < 1 Then
                PicSlider.Left += 1
            Else
                ' The track is the form width minus 29. Example: Width 629, totalrunningtime 400
                ' and runningtime 100 give 600 / 400 * 100 = 150.
                PicSlider.Left = (Me.Width - 29) / totalrunningtime * runningtime
            End If
        End If

        If Playstate = Type_PlayState.Stopped Then
            PicSlider.Left = 0
        End If

        If PicSlider.Left > Me.Width - PicSlider.Width - 1 Then PicSlider.Left = 0

        'Mouse controls over button locations
        buttonUnderMouse = 0
        ' Hit areas are measured from the form's screen bounds, because Cursor.Position is in
        ' screen coordinates. Button 1 spans x 27–53 from the left edge and y 40–12 above the
        ' bottom; button 2 spans x 63–81 and y 34–14.
        If MousePosX >= Me.Left + 27 And MousePosX <= Me.Left + 53 Then
            If MousePosY >= Me.Top + Me.Height - 40 And MousePosY <= Me.Top + Me.Height - 12 Then
                buttonUnderMouse = 1
            End If
        End If

        If MousePosX >= Me.Left + 63 And MousePosX <= Me.Left + 81 Then
            If MousePosY >= Me.Top + Me.Height - 34 And MousePosY <= Me.Top + Me.Height - 14 Then
                buttonUnderMouse = 2
            End If
        End If


        'Buttons
        If Playstate = Type_PlayState.Playing Then
            ' All five images are hidden first, so at most one stays visible; DisableToolbar
            ' suppresses them all.
            Pic_Playing_PauseFocus.Visible = False
            Pic_Playing_StopFocus.Visible = False
            Pic_Stopped_NoFocus.Visible = False
            Pic_Stopped_PlayFocus.Visible = False
            Pic_Playing_NoFocus.Visible = False

            If buttonUnderMouse = 0 Then
                If DisableToolbar = False Then
                    Pic_Playing_NoFocus.Visible = True
                End If
            End If

            If buttonUnderMouse = 1 Then
                If DisableToolbar = False Then
                    Pic_Playing_PauseFocus.Visible = True
                End If
                If LastKeyPressed = False Then
                    ' The masked value is nonzero only while the left mouse button is held.
                    If GetAsyncKeyState(VK_LBUTTON) And &HF0000000 Then
                        ' Audio, Playstate and video are paused together so they resume in step.
                        bs.BASS_ChannelPause(soundtrackStream)
                        Playstate = Type_PlayState.Paused
                        PauseVideo()
                    End If
                    LastKeyPressed = True
                    Exit Sub
                End If
            End If

            If buttonUnderMouse = 2 Then
                If DisableToolbar = False Then
                    Pic_Playing_StopFocus.Visible = True
                End If
                If LastKeyPressed = False Then
                    If GetAsyncKeyState(VK_LBUTTON) And &HF0000000 Then
                        ' Only the state changes here; the frame loop in New sees Stopped, exits,
                        ' and stops the video and audio after it.
                        Playstate = Type_PlayState.Stopped
                    End If
                    LastKeyPressed = True
                    Exit Sub
                End If
            End If
        End If

        'Stopped
        If Playstate = Type_PlayState.Stopped Then
            Pic_Playing_NoFocus.Visible = False
            Pic_Playing_PauseFocus.Visible = False
            Pic_Playing_StopFocus.Visible = False
            Pic_Stopped_NoFocus.Visible = False
            Pic_Stopped_PlayFocus.Visible = False

            If buttonUnderMouse = 0 Or buttonUnderMouse = 2 Then
                If DisableToolbar = False Then
                    Pic_Stopped_NoFocus.Visible = True
                End If
            End If

            If buttonUnderMouse = 1 Then
                If DisableToolbar = False Then
                    Pic_Stopped_PlayFocus.Visible = True
                End If
                If LastKeyPressed = False Then
                    If GetAsyncKeyState(VK_LBUTTON) And &HF0000000 Then
                        ' The idle loop in New sees Playing and jumps to EndVideo, restarting the
                        ' file from its beginning.
                        Playstate = Type_PlayState.Playing
                    End If
                    LastKeyPressed = True
                    Exit Sub
                End If
            End If
        End If

        'Paused
        If Playstate = Type_PlayState.Paused Then
            Pic_Playing_NoFocus.Visible = False
            Pic_Playing_PauseFocus.Visible = False
            Pic_Playing_StopFocus.Visible = False
            Pic_Stopped_NoFocus.Visible = False
            Pic_Stopped_PlayFocus.Visible = False

            If buttonUnderMouse = 0 Then
                If DisableToolbar = False Then
                    Pic_Stopped_NoFocus.Visible = True
                End If
            End If

            If buttonUnderMouse = 1 Then
                If DisableToolbar = False Then
                    Pic_Stopped_PlayFocus.Visible = True
                End If
                If LastKeyPressed = False Then
                    If GetAsyncKeyState(VK_LBUTTON) And &HF0000000 Then
                        ' A restart argument of 0 resumes the stream from its paused position
                        ' instead of replaying it.
                        bs.BASS_ChannelPlay(soundtrackStream, 0)
                        Playstate = Type_PlayState.Playing
                        PlayVideo()
                    End If
                    LastKeyPressed = True
                    Exit Sub
                End If
            End If

            If buttonUnderMouse = 2 Then
                If DisableToolbar = False Then
                    ' The paused layout has no stop-focus image, so hovering stop shows the plain
                    ' stopped image.
                    Pic_Stopped_NoFocus.Visible = True
                End If
                If LastKeyPressed = False Then
                    If GetAsyncKeyState(VK_LBUTTON) And &HF0000000 Then
                        Playstate = Type_PlayState.Stopped
                    End If
                    LastKeyPressed = True
                    Exit Sub
                End If
            End If
        End If

        ' Reached only when no button check exited early, so the next hover tests the click again.
        LastKeyPressed = False

    End Sub
    ''' <summary>
    ''' Returns only after playback ends and the window is closed. It shows the form itself and
    ''' pumps messages with DoEvents, which is why Main does not call Application.Run.
    ''' </summary>
    Sub New()
        MyBase.New()

        InitializeComponent()
        ' Needed so WM_DROPFILES reaches PreFilterMessage before normal dispatch.
        Application.AddMessageFilter(Me)
        DragAcceptFiles(Me.Handle, True)

        If FullScreen = True Then
            MinusHeight = 0
            Me.Left = 0
            Me.Top = 0

            'Hide it
            Me.WindowState = FormWindowState.Maximized
            Me.FormBorderStyle = FormBorderStyle.None
            Pic_Playing_NoFocus.Visible = False
            Pic_Playing_NoFocus.Visible = False
            Pic_Playing_PauseFocus.Visible = False
            Pic_Playing_StopFocus.Visible = False
            Pic_SliderBar.Visible = False
            Pic_Stopped_NoFocus.Visible = False
            Pic_Stopped_PlayFocus.Visible = False
            PicBar.Visible = False
            PicSlider.Visible = False
            CheckLoop.Visible = False
            LblOpen.Visible = False
            lbltime.Visible = False
        End If
        ' Show must come before the loops so Me.Created is True; the fullscreen placement is
        ' applied again once the window exists.
        Me.Show()

        If FullScreen = True Then
            MinusHeight = 0
            Me.Left = 0
            Me.Top = 0
            Me.WindowState = FormWindowState.Maximized
        End If

        If HideMouse = True Then Cursor.Hide()
        ' Mono's X11 driver implements Cursor.Hide as nothing; a blank cursor hides the pointer there.
        If HideMouse = True Then Me.Cursor = New Cursor(GetType(Form1), "Blank.cur")

        'Enabled Sound
        bs.BASS_Init(1, 44100, Bass.Bass_Device.Device_Default, Me.Handle.ToInt32, 0)
        bs.BASS_SetConfig(Bass.BassConfigOptions.BASS_CONFIG_GVOL_STREAM, 255)

        ' Filename is Nothing when no argument was given; "" lets the LCase and Like checks below
        ' run.
        If Filename Is Nothing Then Filename = ""

        Dim g As Graphics
        Dim myaspect As Double
        Dim fullHeight As Integer
        Dim shownTime As Date

        ' Each pass plays one file. Continue Do comes from an Open request, and Exit Do from a
        ' cancelled dialog or a closed window.
        Do 'A little loop so we can switch video files
            'Checking for no video and having to open it
            If LCase(Filename.ToString) Like "*.mng" = False Then
                ' A cancelled dialog keeps the last file chosen; none is chosen then.
                If openfile.ShowDialog() <> DialogResult.OK Then openfile.FileName = ""
                Filename = openfile.FileName
            End If

            'Ensure file exists, else clear the filename
            If File.Exists(Filename) = False Then Filename = "X"

            If Filename = "" Then Exit Do

            Playstate = Type_PlayState.Playing

            If Strings.Right(LCase(Filename), 4) <> ".mng" Then Filename = ""
            If Filename = "X" Then Filename = ""

            'Set up the video player on the picture box
            If DoOpen = False Then
                g = Pic_MNG.CreateGraphics
                hdc = g.GetHdc
                InitializeVideoPlayer()
            End If

            'Just using a label here. You could use a progress bar or whatever.
            'This also sets running time of the MNG and detects if it should run
EndVideo:
            ' Restart target for looping, the Play button and dropped files; StartVideo reopens
            ' Filename from its first frame.
            If Filename = "" Then
                Playstate = Type_PlayState.Stopped
            Else
                StartVideo()
                Playstate = Type_PlayState.Playing
            End If

            'Set size and aspect ratio of video
            Pic_MNG.Top = 0
            Pic_MNG.Left = 0
            Pic_MNG.Height = Me.Height - MinusHeight
            ' FixAspect snaps ratios below 0.91 to 0.75 and above 1.09 to 4:3, keeping near-square
            ' ones. Example: 320x200 gives 1.6, which becomes 1.333.
            myaspect = GetVideoSize.width / GetVideoSize.height ' Adjust as necessary

            If FixAspect = True Then
                If GetVideoSize.width / GetVideoSize.height < 0.91 Then
                    myaspect = 0.75
                ElseIf GetVideoSize.width / GetVideoSize.height > 1.09 Then
                    myaspect = 1.3333333333333333
                End If
            End If

            'Look at the size refrences above
            'I'd advise you guys to make things like this hardcoded with your final size
            'using MinusHeight can get a bit confusing and create the wrong aspect rato
            If Pic_MNG.Height * myaspect > Me.Width Then
                ' Too wide for the form, so it is letterboxed. Example: form 800 wide, 700 high
                ' area, aspect 1.333: 700 * 1.333 = 933 > 800, so the size becomes 800x600 and Top
                ' = 350 - 300 = 50.
                Pic_MNG.Width = Me.Width
                fullHeight = Pic_MNG.Height
                Pic_MNG.Height = Pic_MNG.Width / myaspect
                Pic_MNG.Top = (fullHeight / 2) - (Pic_MNG.Height / 2)
            Else
                ' Pillarbox. Example: a 500 high area gives a width of 666, and Left = 400 - 333 =
                ' 67 on an 800-wide form.
                Pic_MNG.Width = Pic_MNG.Height * myaspect
                Pic_MNG.Left = (Me.Width / 2) - (Pic_MNG.Width / 2)
            End If

            'Show conentnts of the mng in the PictureBox by looping on frames until end of mng or someone stops/pauses the video
            lbltime.Text = ""
            ' Leaves the loop on video end, on Stopped, Open or Dragged, or when the form closes.
            ' While Paused it keeps looping without drawing, so clicks still register, and stops
            ' the timer so runningtime freezes.
            Do While VideoComplete() <> 1 And (Playstate = Type_PlayState.Playing Or Playstate = Type_PlayState.Paused) And Me.Created
                If Playstate = Type_PlayState.Playing Then
                    DrawNewFrame(hdc, Pic_MNG.Width, Pic_MNG.Height, 0)
                    TimerCountSecs.Enabled = True
                Else
                    TimerCountSecs.Enabled = False
                End If

                'Check keypresses and objects e.g. the "button"
                docontrols()
                ' Lets clicks, timer ticks and dropped-file messages run on this thread inside the
                ' loop.
                Application.DoEvents()

                'Put a delay for the next frame
                System.Threading.Thread.Sleep(18)

                'Show the running time
                shownTime = #1/1/2000#
                ' runningtime counts timer ticks, and 20 of them count as one second. Example:
                ' 1240 ticks give 62 s, shown as 01:02. Only Minute and Second are read, so the
                ' display wraps after an hour.
                shownTime = DateAdd(DateInterval.Second, runningtime / 20, shownTime)
                lbltime.Text = Strings.Right("0" & shownTime.Minute.ToString, 2) & ":" & Strings.Right("0" & shownTime.Second.ToString, 2)

                'Showing the Total Time
                If HasRan = True Then
                    ' The total is appended only after one full play has set totalrunningtime.
                    shownTime = #1/1/2000#
                    shownTime = DateAdd(DateInterval.Second, totalrunningtime / 20, shownTime)
                    lbltime.Text = lbltime.Text & "/" & Strings.Right("0" & shownTime.Minute.ToString, 2) & ":" & Strings.Right("0" & shownTime.Second.ToString, 2)
                End If

            Loop

            'Close at the end when fullscreen
            If VideoComplete() = 1 And FullScreen = True Then
                ' In fullscreen, a finished video closes the player.
                Me.Close()
                g.ReleaseHdc(hdc)
                Exit Sub
            End If
            TimerCountSecs.Enabled = False


            'If loop is enabled, start the video again
            If CheckLoop.Checked = True And VideoComplete() = 1 And Me.Created = True Then
                ' The length of the finished play becomes the total, so later passes move the
                ' slider proportionally.
                HasRan = True
                totalrunningtime = runningtime
                GoTo EndVideo
            End If

            If VideoComplete() = 1 Then
                HasRan = True
                totalrunningtime = runningtime
            End If

            'Close on End
            If Playstate = Type_PlayState.Open Or Playstate = Type_PlayState.Dragged Then
            Else
                ' Open and Dragged keep their state for the idle loop; any other exit stops the
                ' video and the audio.
                Playstate = Type_PlayState.Stopped
                If IsPlaying = 1 Then StopVideo() : bs.BASS_ChannelStop(soundtrackStream)
            End If
            ' Waits for a Play click, an Open request or a drop, until the window is closed.
            While Me.Created
                System.Threading.Thread.Sleep(20)
                'Check keypresses and objects e.g. the "button"
                docontrols()
                If Playstate = Type_PlayState.Playing Then GoTo EndVideo
                ' Clearing Filename makes the next pass of the outer loop show the file dialog.
                If Playstate = Type_PlayState.Open Then
                    If IsPlaying = 1 Then StopVideo() : bs.BASS_ChannelStop(soundtrackStream)
                    Filename = ""
                    Continue Do
                End If
                ' HandleDroppedFiles has already set Filename, so the new file simply starts.
                If Playstate = Type_PlayState.Dragged Then Playstate = Type_PlayState.Playing : GoTo EndVideo
                Application.DoEvents()
            End While
            ' Reached only after the form is gone.
            g.ReleaseHdc(hdc)

            bs.BASS_ChannelStop(soundtrackStream)
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' The first argument is the file; later arguments are matched case-insensitively as
    ''' substrings, so "-FullScreen" sets FullScreen. Switches are read only after a file argument.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main(ByVal CmdArgs() As String)
        If CmdArgs.Length > 0 Then
            Filename = CmdArgs(0)
            If UBound(CmdArgs) > 0 Then
                For i = 1 To UBound(CmdArgs)
                    If LCase(CmdArgs(i)) Like "*fullscreen*" Then
                        FullScreen = True
                    End If
                    If LCase(CmdArgs(i)) Like "*hidemouse*" Then
                        HideMouse = True
                    End If
                    If LCase(CmdArgs(i)) Like "*fixaspect*" Then
                        FixAspect = True
                    End If
                Next
            End If
        End If
        ' Constructing the form runs the whole playback; see New.
        Dim frm As Form1 = New Form1
    End Sub

    ''' <summary>
    ''' Runs on the first Show inside New, so the toolbar is laid out relative to the form size
    ''' before the playback loop sizes Pic_MNG.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If DisableToolbar = True Then
            Pic_Playing_NoFocus.Visible = False
            Pic_Playing_PauseFocus.Visible = False
            Pic_Playing_StopFocus.Visible = False
            Pic_SliderBar.Visible = False
            Pic_Stopped_NoFocus.Visible = False
            Pic_Stopped_PlayFocus.Visible = False
            PicBar.Visible = False
            PicSlider.Visible = False
            lbltime.Visible = False
        End If

        Pic_MNG.Width = Me.Width
        Pic_MNG.Top = 0
        Pic_MNG.Left = 0
        Pic_MNG.Height = Me.Height - MinusHeight

        CheckLoop.Left = Me.Width - 61
        CheckLoop.Top = Me.Height - 66 '455

        LblOpen.Left = Me.Width - 125
        LblOpen.Top = Me.Height - 66

        lbltime.Left = LblOpen.Left - lbltime.Width
        lbltime.Top = Me.Height - 66

        PicBar.Width = Me.Width

        Pic_SliderBar.Width = Me.Width
        Pic_SliderBar.Top = Me.Height - 79 '389
        PicSlider.Top = Me.Height - 77 '391
        PicBar.Top = Me.Height - 66 '401

        Pic_Playing_StopFocus.Top = Me.Height - 65 '400
        Pic_Playing_PauseFocus.Top = Me.Height - 65 '400
        Pic_Playing_NoFocus.Top = Me.Height - 65 '400
        Pic_Stopped_NoFocus.Top = Me.Height - 65 '400
        Pic_Stopped_PlayFocus.Top = Me.Height - 65 '400
    End Sub

    ''' <summary>
    ''' Repeats Load's layout; when a video is playing, it also refits Pic_MNG.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        PicBar.Width = Me.Width

        Pic_SliderBar.Width = Me.Width
        Pic_SliderBar.Top = Me.Height - 79 '389
        PicSlider.Top = Me.Height - 77 '391
        PicBar.Top = Me.Height - 66 '401

        Pic_Playing_StopFocus.Top = Me.Height - 65 '400
        Pic_Playing_PauseFocus.Top = Me.Height - 65 '400
        Pic_Playing_NoFocus.Top = Me.Height - 65 '400
        Pic_Stopped_NoFocus.Top = Me.Height - 65 '400
        Pic_Stopped_PlayFocus.Top = Me.Height - 65 '400

        CheckLoop.Left = Me.Width - 61
        CheckLoop.Top = Me.Height - 66 '455

        LblOpen.Left = Me.Width - 125
        LblOpen.Top = Me.Height - 66

        lbltime.Left = LblOpen.Left - lbltime.Width
        lbltime.Top = Me.Height - 66

        If Functions.IsPlaying = 1 Then 'Only while a video is playing
            'Set size and aspect ratio of video
            Pic_MNG.Width = Me.Width
            Pic_MNG.Top = 0
            Pic_MNG.Left = 0
            Pic_MNG.Height = Me.Height - MinusHeight
            Pic_MNG.Left = (Pic_MNG.Width / 2) - (Functions.GetVideoSize.width / 2)
            Pic_MNG.Top = (Pic_MNG.Height / 2) - (Functions.GetVideoSize.height / 2)
            Pic_MNG.Height = Me.Height - MinusHeight - Pic_MNG.Top

            'Look at the size refrences above
            'I'd advise you guys to make things like this hardcoded with your final size
            'using MinusHeight can get a bit confusing and create the wrong aspect rato
            Pic_MNG.Width = Functions.GetVideoSize.width
            Pic_MNG.Top = 0
            Pic_MNG.Left = 0
            Pic_MNG.Height = Me.Height - MinusHeight

            ' Uses the same FixAspect snapping and fitting as New, with 0.91/1.09 thresholds.
            Dim myaspect As Double = Functions.GetVideoSize.width / Functions.GetVideoSize.height ' / Adjust as necessary
            If FixAspect = True Then
                If Functions.GetVideoSize.width / Functions.GetVideoSize.height < 0.91 Then
                    myaspect = 0.75
                ElseIf Functions.GetVideoSize.width / Functions.GetVideoSize.height > 1.09 Then
                    myaspect = 1.3333333333333333
                End If
            End If

            'Look at the size refrences above
            'I'd advise you guys to make things like this hardcoded with your final size
            'using MinusHeight can get a bit confusing and create the wrong aspect rato
            If Pic_MNG.Height * myaspect > Me.Width Then
                Pic_MNG.Width = Me.Width
                Dim fullHeight As Integer = Pic_MNG.Height
                Pic_MNG.Height = Pic_MNG.Width / myaspect
                Pic_MNG.Top = (fullHeight / 2) - (Pic_MNG.Height / 2)
            Else
                Pic_MNG.Width = Pic_MNG.Height * myaspect
                Pic_MNG.Left = (Me.Width / 2) - (Pic_MNG.Width / 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' HasRan is reset only for a different file, so looping the same file keeps its known total
    ''' length. runningtime and the slider restart at 0.
    ''' </summary>
    Private Sub StartVideo()
        If Functions.IsPlaying = 1 Then Functions.StopVideo()
        OpenVideo(Filename, hdc, False)
        If Filename <> LastFilename Then HasRan = False
        LastFilename = Filename
        Functions.StartVideo()
        runningtime = 0
        PicSlider.Left = 0
        Me.Text = "MNGer - MNG Player - " & Filename
        ' Stops and frees the old stream before its handle is replaced.
        bs.BASS_ChannelStop(soundtrackStream)
        bs.BASS_StreamFree(soundtrackStream)
        If Playstate = Type_PlayState.Playing Then
            ' Soundtrack path: the whole path lowercased with ".mng" replaced, e.g.
            ' "C:\Anim\Intro.MNG" becomes "c:\anim\intro.mp3".
            soundtrackStream = bs.BASS_StreamCreateFile(0, Replace(LCase(Filename), ".mng", ".mp3"), 0, 0, Bass.StreamCreateFile.BASS_CREATEFILE_DEFAULT)
            bs.BASS_ChannelStop(soundtrackStream)
            ' Restart -1 plays the stream from its start, in step with the first frame.
            bs.BASS_ChannelPlay(soundtrackStream, -1)
        End If
    End Sub

    Private Sub Pic_Playing_NoFocus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pic_Playing_NoFocus.Click

    End Sub

    ''' <summary>
    ''' The frame loop exits on Open, and the idle loop then clears Filename so the outer loop shows
    ''' the dialog; DoOpen stops the player from being set up again.
    ''' </summary>
    Private Sub LblOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblOpen.Click
        DoOpen = True
        bs.BASS_ChannelStop(soundtrackStream)
        Playstate = Type_PlayState.Open
    End Sub

    Private Sub Form1_DragDrop(ByVal sender As System.Object, ByVal e As DragEventArgs) Handles Me.DragDrop
    End Sub

    Private Sub Form1_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
    End Sub

    Private Sub LblOpen_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LblOpen.DragEnter
    End Sub

    Private Sub Form1_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
    End Sub

    Private Sub Form1_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragLeave
    End Sub

    ''' <summary>
    ''' Returning True consumes the drop message. Each path is read into a 256-character buffer and
    ''' passed on, so with several dropped files the last accepted one becomes Filename.
    ''' </summary>
    Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
        Dim i As Integer
        Dim iFiles As Integer
        Dim sb As StringBuilder

        If m.Msg = WM_DROPFILES Then
            'How many files being dropped
            iFiles = DragQueryFile(m.WParam, -1, Nothing, 0)

            For i = 0 To iFiles
                'Get the filename and path
                sb = New StringBuilder(256)
                DragQueryFile(m.WParam, i, sb, 256)
                HandleDroppedFiles(sb.ToString)
            Next

            'All done
            DragFinish(m.WParam)
            PreFilterMessage = True
        Else
            PreFilterMessage = False
        End If
    End Function
    ''' <summary>
    ''' Empty paths and non-.mng names are ignored; Dragged makes the frame loop exit and the idle
    ''' loop start the new file.
    ''' </summary>
    Public Sub HandleDroppedFiles(ByVal file As String)
        If Len(file) > 0 Then
            'Only accept MNG files
            If Strings.Right(LCase(file), 4) = ".mng" Then
                Playstate = Type_PlayState.Stopped
                Playstate = Type_PlayState.Dragged
                Filename = file
            End If
        End If
    End Sub

    Private Sub openfile_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles openfile.FileOk

    End Sub

    ''' <summary>
    ''' Enabled only while frames are drawn in Playing, so runningtime counts only playing time.
    ''' </summary>
    Private Sub TimerCountSecs_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCountSecs.Tick
        runningtime += 1
    End Sub
End Class
