''' <summary>
''' What the player does, each through Form1.Main as the program starts.
''' </summary>
Public Class PlayerTests

    ''' <summary>
    ''' Each test gets its own folder, with an empty wide.mp3 beside wide.mng and no soundtrack for
    ''' tall.mng.
    ''' </summary>
    Private ReadOnly dir As String = Clips("wide.mp3")
    Private ReadOnly wide As String = IO.Path.Combine(dir, "wide.mng")
    Private ReadOnly tall As String = IO.Path.Combine(dir, "tall.mng")

    <Fact>
    Public Sub PlaysTheFileNamedOnTheCommandLine()
        Dim seen As New List(Of Tuple(Of Color, Integer)), slid = False, aspect = 0.0, label = "", title = ""
        Run({wide},
            Function(f)
                title = f.Text
                Dim c = Shown(f)
                ' Only changes of colour are kept, each with the tick it was first seen, so the
                ' gaps between entries time the frames.
                If seen.Count = 0 OrElse seen.Last().Item1 <> c Then seen.Add(Tuple.Create(c, Environment.TickCount))
                slid = slid Or f.PicSlider.Left > 0
                aspect = f.Pic_MNG.Width / f.Pic_MNG.Height
                If f.lbltime.Text <> "" Then label = f.lbltime.Text
                ' This step repeats on every tick until the clip stops by itself.
                Return Playstate = Type_PlayState.Stopped
            End Function)

        ' Black samples are left out, so only the clip's own colours are compared, in order.
        Dim colours = seen.Select(Function(s) s.Item1.ToArgb()).Where(Function(c) c <> Color.Black.ToArgb()).ToList()
        Assert.Equal({Color.Red.ToArgb(), Color.Lime.ToArgb(), Color.Blue.ToArgb()}, colours)
        Dim lime = seen.First(Function(s) s.Item1.ToArgb() = Color.Lime.ToArgb()).Item2
        Dim blue = seen.First(Function(s) s.Item1.ToArgb() = Color.Blue.ToArgb()).Item2
        ' Lime's time on screen, from its first sighting to blue's, must fall between 220 and 420
        ' ms.
        Assert.InRange(blue - lime, 220, 420)
        ' Within 3% of 64:36, about 1.724 to 1.831.
        Assert.InRange(aspect, 64 / 36 * 0.97, 64 / 36 * 1.03)
        Assert.True(slid)
        Assert.Matches("^\d\d:\d\d$", label)
        Assert.Equal("MNGer - MNG Player - " & wide, title)
    End Sub

    <Fact>
    Public Sub OpensTheDialogWithNoFileAndAfterACancel()
        Dim cancelledAt = 0, replayed = False
        Run({},
            Choose(wide),
            Playing(wide),
            Function(f) Click(f.LblOpen),
            Choose(Nothing),
            Function(f)
                ' Marks the first tick of this step, right after the cancel.
                If cancelledAt = 0 Then cancelledAt = Environment.TickCount
                replayed = replayed Or Playstate = Type_PlayState.Playing
                ' Holds for over a second after the cancel, while replayed catches any moment the
                ' old clip starts again.
                Return Environment.TickCount - cancelledAt > 1000 And Playstate = Type_PlayState.Stopped
            End Function,
            Function(f) Click(f.LblOpen),
            Choose(tall),
            Playing(tall))
        Assert.False(replayed)
        ' A command-line file that is not an MNG also leads to the open dialog.
        Run({IO.Path.Combine(dir, "notes.txt")}, Choose(tall), Playing(tall))
    End Sub

    <Fact>
    Public Sub PausesAndResumes()
        Dim held = 0, heldTicks = 0, pausedAt = 0, moved = False
        Dim log = Run({wide},
            Function(f) Shown(f).ToArgb() = Color.Red.ToArgb(),
            PlayPause, Until(Type_PlayState.Paused),
            Function(f)
                ' The colour and the seconds count at the moment of pausing; the next 700 ms are
                ' compared against them.
                held = Shown(f).ToArgb()
                heldTicks = runningtime
                pausedAt = Environment.TickCount
                ' Passes only once the seconds timer has been switched off.
                Return Not f.TimerCountSecs.Enabled
            End Function,
            Function(f)
                moved = moved Or Shown(f).ToArgb() <> held Or runningtime <> heldTicks
                Return Environment.TickCount - pausedAt > 700
            End Function,
            PlayPause, Until(Type_PlayState.Playing),
            Function(f) Shown(f).ToArgb() = Color.Lime.ToArgb())
        Assert.Equal(Color.Red.ToArgb(), held)
        Assert.False(moved)
        ' Singleline lets .* cross lines, so the soundtrack's paused line must come before its
        ' resumed line.
        Assert.Matches(New Regex("paused\n.*resumed\n", RegexOptions.Singleline), log)
    End Sub

    <Fact>
    Public Sub StopsAndPlaysAgainFromTheStart()
        Dim log = Run({wide},
            Function(f) Shown(f).ToArgb() = Color.Lime.ToArgb(),
            StopButton, Until(Type_PlayState.Stopped),
            Function(f) f.PicSlider.Left = 0 And IsPlaying() = 0,
            PlayPause, Until(Type_PlayState.Playing),
            Function(f) Shown(f).ToArgb() = Color.Red.ToArgb())
        Assert.Matches(New Regex("playing from the start\n.*stopped\n.*playing from the start\n", RegexOptions.Singleline), log)
    End Sub

    <Fact>
    Public Sub LearnsTheLengthAtTheEnd()
        Dim total = 0, label = ""
        Run({wide},
            Function(f) Playstate = Type_PlayState.Stopped,
            Function(f)
                ' Read on each tick until HasRan is set after the first run, so total holds the
                ' length learned then.
                total = totalrunningtime
                Return HasRan
            End Function,
            PlayPause, Until(Type_PlayState.Playing),
            Function(f)
                label = f.lbltime.Text
                Dim width = f.Width - 29
                ' The slider must sit within one second either side of runningtime's share of the
                ' track: a form width of 700 gives 671 px, and with total 10 and runningtime 4
                ' that is between 201.3 and 335.5.
                Return runningtime > 2 AndAlso f.PicSlider.Left >= width / total * (runningtime - 1) And f.PicSlider.Left <= width / total * (runningtime + 1)
            End Function)
        Assert.InRange(total, 4, 30)
        Assert.Matches("^\d\d:\d\d/\d\d:\d\d$", label)
    End Sub

    <Fact>
    Public Sub LoopsWithLoopChecked()
        Dim soundtracks = 0
        Run({wide},
            Function(f) Shown(f).ToArgb() = Color.Red.ToArgb() AndAlso Click(f.CheckLoop, f.LblOpen.Right - f.CheckLoop.Left + 8),
            Function(f) f.CheckLoop.Checked And HasRan And Playstate = Type_PlayState.Playing,
            Function(f) Shown(f).ToArgb() = Color.Red.ToArgb() And f.lbltime.Text.Contains("/"),
            Function(f)
                ' Counts this process's descriptors open on the soundtrack during the second pass.
                soundtracks = Opened(IO.Path.Combine(dir, "wide.mp3"))
                Return True
            End Function)
        ' Each pass frees the stream of the one before, with its file.
        Assert.Equal(1, soundtracks)
    End Sub

    <Fact>
    Public Sub OpenStopsTheClipAndPlaysTheChosenOne()
        Dim log = Run({wide},
            Function(f) Shown(f).ToArgb() = Color.Red.ToArgb(),
            Function(f) Click(f.LblOpen),
            Function(f) Dialog() IsNot Nothing And IsPlaying() = 0,
            Choose(tall),
            Playing(tall))
        Assert.Contains("wide.mp3: stopped", log)
    End Sub

    <Fact>
    Public Sub PlaysADroppedMngAndIgnoresOtherFiles()
        Dim notes = IO.Path.Combine(dir, "notes.txt")
        IO.File.WriteAllText(notes, "")
        ' A drop holding no MNG leaves the current clip playing, while one that includes tall.mng
        ' switches to it.
        Run({wide},
            Function(f) Shown(f).ToArgb() = Color.Red.ToArgb(),
            Function(f) Drop(f, notes),
            Playing(wide),
            Function(f) Drop(f, notes, tall),
            Playing(tall))
    End Sub

    ''' <summary>
    ''' Hands the window a WM_DROPFILES message with a DROPFILES block naming the files in UTF-16.
    ''' </summary>
    Private Function Drop(ByVal f As Form1, ByVal ParamArray files() As String) As Boolean
        ' The names are separated by NULs and the list ends in two NULs, as DROPFILES expects.
        Dim names = Text.Encoding.Unicode.GetBytes(String.Join(vbNullChar, files) & vbNullChar & vbNullChar)
        ' A 20-byte DROPFILES header followed by the names.
        Dim block = Marshal.AllocHGlobal(20 + names.Length)
        ' pFiles: the names start 20 bytes into the block.
        Marshal.Copy(BitConverter.GetBytes(20), 0, block, 4)
        ' The drop point and the non-client flag are zeroed.
        Marshal.Copy(New Byte(11) {}, 0, block + 4, 12)
        ' fWide = 1 marks the names as UTF-16.
        Marshal.Copy(BitConverter.GetBytes(1), 0, block + 16, 4)
        Marshal.Copy(names, 0, block + 20, names.Length)
        ' Goes straight to the form's message filter, which must report the message handled; the
        ' block is freed only after it returns.
        Assert.True(f.PreFilterMessage(Message.Create(f.Handle, Form1.WM_DROPFILES, block, IntPtr.Zero)))
        Marshal.FreeHGlobal(block)
        Return True
    End Function

    <Fact>
    Public Sub EscapeEndsTheProgram()
        Run({wide},
            Function(f) Shown(f).ToArgb() = Color.Red.ToArgb(),
            Function(f)
                ' The pointer is moved 10 px below the window's top edge, at its centre, before
                ' Escape is pressed.
                Dim p = f.PointToScreen(New Point(f.Width \ 2, 10))
                Xdotool("mousemove " & p.X & " " & p.Y & " key Escape")
                Return True
            End Function,
            EndsByItself)
        ' No Form1 is left open once the player has closed itself.
        Assert.Empty(Application.OpenForms.OfType(Of Form1))
    End Sub

    <Fact>
    Public Sub FullscreenHidesTheToolbarAndEndsWithTheClip()
        Dim toolbar = True
        Run({wide, "-FullScreen"},
            Function(f)
                toolbar = f.PicBar.Visible Or f.Pic_SliderBar.Visible Or f.lbltime.Visible Or f.LblOpen.Visible Or f.CheckLoop.Visible
                ' Borderless and covering the primary screen; the toolbar flags are sampled on the
                ' same ticks.
                Return f.FormBorderStyle = FormBorderStyle.None And f.Bounds = Screen.PrimaryScreen.Bounds
            End Function,
            EndsByItself)
        Assert.False(toolbar)
        ' The picture box's device context must be released before its Graphics is finalized.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    <Fact>
    Public Sub HidemouseHidesThePointer()
        Dim pixels = -1
        Run({wide, "-hidemouse"},
            Function(f)
                Dim p = f.Pic_MNG.PointToScreen(New Point(f.Pic_MNG.Width \ 2, f.Pic_MNG.Height \ 2))
                Xdotool("mousemove " & p.X & " " & p.Y)
                Return True
            End Function,
            Function(f)
                ' Read on the step after the pointer has been moved onto the picture.
                pixels = PointerPixels()
                Return True
            End Function)
        Assert.Equal(0, pixels)
    End Sub

    <Fact>
    Public Sub FixaspectSnapsWideAndTallClips()
        ' Expected ratios for each clip under -fixaspect, checked within 2%.
        For Each clip In {Tuple.Create("wide.mng", 4 / 3), Tuple.Create("tall.mng", 3 / 4), Tuple.Create("square.mng", 50 / 48)}
            Dim aspect = 0.0
            Run({IO.Path.Combine(dir, clip.Item1), "-fixaspect"},
                Function(f)
                    aspect = f.Pic_MNG.Width / f.Pic_MNG.Height
                    Return Playstate = Type_PlayState.Playing
                End Function)
            Assert.InRange(aspect, clip.Item2 * 0.98, clip.Item2 * 1.02)
        Next
    End Sub

    <Fact>
    Public Sub ResizingMovesTheToolbarAndRefitsTheClip()
        Run({wide},
            Function(f) Shown(f).ToArgb() = Color.Red.ToArgb(),
            Function(f)
                ' The next step waits for the toolbar at height − 66, LblOpen at width − 125, and
                ' the picture filling the width at 36/64 of it within 2 px, which is 393.75 for
                ' 700.
                f.Size = New Size(700, 600)
                Return True
            End Function,
            Function(f) f.PicBar.Top = f.Height - 66 And f.LblOpen.Left = f.Width - 125 And f.Pic_MNG.Width = f.Width And Math.Abs(f.Pic_MNG.Height - f.Width * 36 / 64) <= 2)
    End Sub

    <Fact>
    Public Sub PlaysTheLowercasedSoundtrackBesideTheClip()
        ' The clip name has capitals, while the soundtrack looked for is its lowercased name with
        ' .mp3.
        Dim clip = IO.Path.Combine(dir, "Song.MNG")
        IO.File.Copy(wide, clip)
        IO.File.WriteAllText(IO.Path.Combine(dir, "song.mp3"), "")
        Dim log = Run({clip}, Function(f) Playstate = Type_PlayState.Stopped)
        Assert.Contains(IO.Path.Combine(dir, "song.mp3") & ": playing from the start", log)
        Assert.Contains("song.mp3: stopped", log)
        ' tall.mng has no soundtrack beside it, so nothing with bass: is logged.
        Dim silent = Run({tall}, Playing(tall), Function(f) Playstate = Type_PlayState.Stopped)
        Assert.DoesNotContain("bass:", silent)
    End Sub

End Class
