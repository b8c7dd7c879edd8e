''' <summary>
''' Runs the player as its users start it, through Form1.Main, and drives it from inside: a timer
''' ticks within the player's own loops, and each tick runs the steps in turn for as long as they
''' return True. The player is closed after the last step.
''' </summary>
Module Player

    Private Declare Function dup Lib "libc.so.6" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc.so.6" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XFixesGetCursorImage Lib "libXfixes.so.3" (ByVal display As IntPtr) As IntPtr
    Private Declare Function readlink Lib "libc.so.6" (ByVal path As String, ByVal buf() As Byte, ByVal size As IntPtr) As IntPtr

    ''' <summary>
    ''' A last step: the player ends by itself, with no close from the test.
    ''' </summary>
    Public ReadOnly EndsByItself As Func(Of Form1, Boolean) = Function(f) False

    ''' <summary>
    ''' A new folder holding the test clips and an empty soundtrack for each name given.
    ''' </summary>
    Public Function Clips(ParamArray mp3s() As String) As String
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "mnger-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        For Each clip In IO.Directory.GetFiles(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clips"))
            IO.File.Copy(clip, IO.Path.Combine(dir, IO.Path.GetFileName(clip)))
        Next
        For Each mp3 In mp3s
            IO.File.WriteAllText(IO.Path.Combine(dir, mp3), "")
        Next
        Return dir
    End Function

    ''' <summary>
    ''' Runs Main with args and the steps; returns what was written on standard error meanwhile
    ''' (the soundtrack stand-in's lines). Fails when a step waits more than 10 s.
    ''' </summary>
    Public Function Run(ByVal args() As String, ByVal ParamArray steps() As Func(Of Form1, Boolean)) As String
        ' Module2's state as a new process has it.
        FullScreen = False : FixAspect = False : HideMouse = False : HasRan = False : DoOpen = False
        MinusHeight = 80 : runningtime = 0 : totalrunningtime = 0 : LastKeyPressed = False
        Playstate = Type_PlayState.Stopped : Filename = Nothing : LastFilename = Nothing

        Dim done = 0, since = Environment.TickCount, timedOut = False, failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 5}
        AddHandler timer.Tick,
            Sub()
                Dim f = Application.OpenForms.OfType(Of Form1).FirstOrDefault()
                If f Is Nothing Then Exit Sub
                Try
                    Do While done < steps.Length AndAlso steps(done)(f)
                        done += 1
                        since = Environment.TickCount
                    Loop
                Catch ex As Exception
                    failure = ex
                End Try
                timedOut = Environment.TickCount - since > 10000
                If done = steps.Length Or failure IsNot Nothing Or timedOut Then
                    timer.Stop()
                    Dialog()?.Close()
                    f.Close()
                End If
            End Sub

        Dim log = IO.Path.GetTempFileName()
        Dim stderr = dup(2)
        Using file As New IO.FileStream(log, IO.FileMode.Create)
            dup2(file.SafeFileHandle.DangerousGetHandle().ToInt32(), 2)
        End Using
        timer.Start()
        Try
            Form1.Main(args)
        Finally
            timer.Dispose()
            dup2(stderr, 2)
        End Try
        If failure IsNot Nothing Then Throw New Exception("step " & (done + 1) & " failed", failure)
        Assert.False(timedOut, "step " & (done + 1) & " of " & steps.Length & " did not happen")
        Assert.True(done = steps.Length Or steps(Math.Min(done, steps.Length - 1)) Is EndsByItself, "the player ended at step " & (done + 1))
        Return IO.File.ReadAllText(log)
    End Function

    Public Sub Xdotool(ByVal args As String)
        Process.Start("xdotool", args).WaitForExit()
    End Sub

    ''' <summary>
    ''' Holds the left mouse button down at x px from the window's left edge and y px above its
    ''' bottom edge, in screen coordinates as docontrols tests them.
    ''' </summary>
    Public Function Press(ByVal x As Integer, ByVal y As Integer) As Func(Of Form1, Boolean)
        Return Function(f)
                   Xdotool("mousemove " & f.Left + x & " " & f.Top + f.Height - y & " mousedown 1")
                   Return True
               End Function
    End Function

    Public ReadOnly PlayPause As Func(Of Form1, Boolean) = Press(40, 26)
    Public ReadOnly StopButton As Func(Of Form1, Boolean) = Press(72, 24)

    ''' <summary>
    ''' Waits for the state that a press brings, then lets the button go.
    ''' </summary>
    Public Function Until(ByVal state As Type_PlayState) As Func(Of Form1, Boolean)
        Return Function(f)
                   If Playstate <> state Then Return False
                   Xdotool("mouseup 1")
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Clicks c at x px from its left edge, by default at its centre.
    ''' </summary>
    Public Function Click(ByVal c As Control, Optional ByVal x As Integer = -1) As Boolean
        Dim p = c.PointToScreen(New Point(If(x < 0, c.Width \ 2, x), c.Height \ 2))
        Xdotool("mousemove " & p.X & " " & p.Y & " click 1")
        Return True
    End Function

    ''' <summary>
    ''' The colour on screen at the centre of the picture box that frames are drawn into.
    ''' </summary>
    Public Function Shown(ByVal f As Form1) As Color
        Using pixel As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(pixel)
            g.CopyFromScreen(f.Pic_MNG.PointToScreen(New Point(f.Pic_MNG.Width \ 2, f.Pic_MNG.Height \ 2)), Point.Empty, New Size(1, 1))
            Return pixel.GetPixel(0, 0)
        End Using
    End Function

    ''' <summary>
    ''' How many pixels of the mouse pointer's image, as the X server shows it now, are not transparent.
    ''' </summary>
    Public Function PointerPixels() As Integer
        ' XFixesCursorImage: x, y, width, height, xhot, yhot (16 bits each), serial, then the ARGB
        ' pixels, one unsigned long each.
        Dim image = XFixesGetCursorImage(XOpenDisplay(IntPtr.Zero))
        Dim pixels = Marshal.ReadIntPtr(image, 24)
        Dim count = 0
        For i = 0 To Marshal.ReadInt16(image, 4) * Marshal.ReadInt16(image, 6) - 1
            If Marshal.ReadInt64(pixels, i * 8) >> 24 <> 0 Then count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' How many of this process's file descriptors are open on file.
    ''' </summary>
    Public Function Opened(ByVal file As String) As Integer
        Dim buf(4095) As Byte
        Return IO.Directory.GetFileSystemEntries("/proc/self/fd").Count(Function(fd) Text.Encoding.UTF8.GetString(buf, 0, Math.Max(0, readlink(fd, buf, New IntPtr(4096)).ToInt32())) = file)
    End Function

    Public Function Dialog() As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(d) d.Text = "Open MNG File")
    End Function

    Private Function Find(Of T As Control)(ByVal parent As Control, ByVal match As Func(Of T, Boolean)) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso match(CType(c, T)) Then Return CType(c, T)
            Dim inner = Find(c, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Once the open dialog shows, types file into its name box and presses Open, or presses
    ''' Cancel for Nothing.
    ''' </summary>
    Public Function Choose(ByVal file As String) As Func(Of Form1, Boolean)
        Return Function(f)
                   Dim d = Dialog()
                   If d Is Nothing OrElse Not d.Visible Then Return False
                   If file IsNot Nothing Then Find(Of ComboBox)(d, Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   Find(Of Button)(d, Function(b) b.Text = If(file Is Nothing, "Cancel", "Open")).PerformClick()
                   Return True
               End Function
    End Function

    Public Function Playing(ByVal file As String) As Func(Of Form1, Boolean)
        Return Function(f) Playstate = Type_PlayState.Playing And f.Text = "MNGer - MNG Player - " & file
    End Function

End Module
