Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PicSlider As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_Playing_PauseFocus As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_Playing_StopFocus As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_Stopped_NoFocus As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_Stopped_PlayFocus As System.Windows.Forms.PictureBox
    Friend WithEvents PicBar As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_Playing_NoFocus As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_SliderBar As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_MNG As System.Windows.Forms.PictureBox
    Friend WithEvents CheckLoop As System.Windows.Forms.CheckBox
    Friend WithEvents openfile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents LblOpen As System.Windows.Forms.Label
    Friend WithEvents lbltime As System.Windows.Forms.Label
    Friend WithEvents TimerCountSecs As System.Windows.Forms.Timer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.PicBar = New System.Windows.Forms.PictureBox
        Me.PicSlider = New System.Windows.Forms.PictureBox
        Me.Pic_SliderBar = New System.Windows.Forms.PictureBox
        Me.Pic_Playing_NoFocus = New System.Windows.Forms.PictureBox
        Me.Pic_Playing_PauseFocus = New System.Windows.Forms.PictureBox
        Me.Pic_Playing_StopFocus = New System.Windows.Forms.PictureBox
        Me.Pic_Stopped_NoFocus = New System.Windows.Forms.PictureBox
        Me.Pic_Stopped_PlayFocus = New System.Windows.Forms.PictureBox
        Me.Pic_MNG = New System.Windows.Forms.PictureBox
        Me.CheckLoop = New System.Windows.Forms.CheckBox
        Me.openfile = New System.Windows.Forms.OpenFileDialog
        Me.LblOpen = New System.Windows.Forms.Label
        Me.lbltime = New System.Windows.Forms.Label
        Me.TimerCountSecs = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'PicBar
        '
        Me.PicBar.Image = CType(resources.GetObject("PicBar.Image"), System.Drawing.Image)
        Me.PicBar.Location = New System.Drawing.Point(0, 234)
        Me.PicBar.Name = "PicBar"
        Me.PicBar.Size = New System.Drawing.Size(296, 40)
        Me.PicBar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicBar.TabIndex = 0
        Me.PicBar.TabStop = False
        '
        'PicSlider
        '
        Me.PicSlider.Image = CType(resources.GetObject("PicSlider.Image"), System.Drawing.Image)
        Me.PicSlider.Location = New System.Drawing.Point(0, 224)
        Me.PicSlider.Name = "PicSlider"
        Me.PicSlider.Size = New System.Drawing.Size(23, 8)
        Me.PicSlider.TabIndex = 1
        Me.PicSlider.TabStop = False
        '
        'Pic_SliderBar
        '
        Me.Pic_SliderBar.Image = CType(resources.GetObject("Pic_SliderBar.Image"), System.Drawing.Image)
        Me.Pic_SliderBar.Location = New System.Drawing.Point(0, 221)
        Me.Pic_SliderBar.Name = "Pic_SliderBar"
        Me.Pic_SliderBar.Size = New System.Drawing.Size(320, 13)
        Me.Pic_SliderBar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pic_SliderBar.TabIndex = 2
        Me.Pic_SliderBar.TabStop = False
        '
        'Pic_Playing_NoFocus
        '
        Me.Pic_Playing_NoFocus.Image = CType(resources.GetObject("Pic_Playing_NoFocus.Image"), System.Drawing.Image)
        Me.Pic_Playing_NoFocus.Location = New System.Drawing.Point(0, 235)
        Me.Pic_Playing_NoFocus.Name = "Pic_Playing_NoFocus"
        Me.Pic_Playing_NoFocus.Size = New System.Drawing.Size(88, 40)
        Me.Pic_Playing_NoFocus.TabIndex = 3
        Me.Pic_Playing_NoFocus.TabStop = False
        '
        'Pic_Playing_PauseFocus
        '
        Me.Pic_Playing_PauseFocus.Image = CType(resources.GetObject("Pic_Playing_PauseFocus.Image"), System.Drawing.Image)
        Me.Pic_Playing_PauseFocus.Location = New System.Drawing.Point(0, 235)
        Me.Pic_Playing_PauseFocus.Name = "Pic_Playing_PauseFocus"
        Me.Pic_Playing_PauseFocus.Size = New System.Drawing.Size(94, 56)
        Me.Pic_Playing_PauseFocus.TabIndex = 4
        Me.Pic_Playing_PauseFocus.TabStop = False
        '
        'Pic_Playing_StopFocus
        '
        Me.Pic_Playing_StopFocus.Image = CType(resources.GetObject("Pic_Playing_StopFocus.Image"), System.Drawing.Image)
        Me.Pic_Playing_StopFocus.Location = New System.Drawing.Point(0, 235)
        Me.Pic_Playing_StopFocus.Name = "Pic_Playing_StopFocus"
        Me.Pic_Playing_StopFocus.Size = New System.Drawing.Size(96, 64)
        Me.Pic_Playing_StopFocus.TabIndex = 5
        Me.Pic_Playing_StopFocus.TabStop = False
        '
        'Pic_Stopped_NoFocus
        '
        Me.Pic_Stopped_NoFocus.Image = CType(resources.GetObject("Pic_Stopped_NoFocus.Image"), System.Drawing.Image)
        Me.Pic_Stopped_NoFocus.Location = New System.Drawing.Point(0, 235)
        Me.Pic_Stopped_NoFocus.Name = "Pic_Stopped_NoFocus"
        Me.Pic_Stopped_NoFocus.Size = New System.Drawing.Size(112, 40)
        Me.Pic_Stopped_NoFocus.TabIndex = 6
        Me.Pic_Stopped_NoFocus.TabStop = False
        '
        'Pic_Stopped_PlayFocus
        '
        Me.Pic_Stopped_PlayFocus.Image = CType(resources.GetObject("Pic_Stopped_PlayFocus.Image"), System.Drawing.Image)
        Me.Pic_Stopped_PlayFocus.Location = New System.Drawing.Point(0, 235)
        Me.Pic_Stopped_PlayFocus.Name = "Pic_Stopped_PlayFocus"
        Me.Pic_Stopped_PlayFocus.Size = New System.Drawing.Size(112, 40)
        Me.Pic_Stopped_PlayFocus.TabIndex = 7
        Me.Pic_Stopped_PlayFocus.TabStop = False
        '
        'Pic_MNG
        '
        Me.Pic_MNG.Enabled = False
        Me.Pic_MNG.Location = New System.Drawing.Point(56, 72)
        Me.Pic_MNG.Name = "Pic_MNG"
        Me.Pic_MNG.Size = New System.Drawing.Size(192, 136)
        Me.Pic_MNG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pic_MNG.TabIndex = 8
        Me.Pic_MNG.TabStop = False
        '
        'CheckLoop
        '
        Me.CheckLoop.BackColor = System.Drawing.Color.Transparent
        Me.CheckLoop.BackgroundImage = CType(resources.GetObject("CheckLoop.BackgroundImage"), System.Drawing.Image)
        Me.CheckLoop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckLoop.ForeColor = System.Drawing.Color.Black
        Me.CheckLoop.Location = New System.Drawing.Point(232, 256)
        Me.CheckLoop.Name = "CheckLoop"
        Me.CheckLoop.Size = New System.Drawing.Size(88, 40)
        Me.CheckLoop.TabIndex = 9
        Me.CheckLoop.Text = "Loop"
        '
        'openfile
        '
        Me.openfile.DefaultExt = "mng"
        Me.openfile.Filter = "MNG Video (*.mng)|*.mng"
        Me.openfile.Title = "Open MNG File"
        '
        'LblOpen
        '
        Me.LblOpen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblOpen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LblOpen.Image = CType(resources.GetObject("LblOpen.Image"), System.Drawing.Image)
        Me.LblOpen.Location = New System.Drawing.Point(136, 312)
        Me.LblOpen.Name = "LblOpen"
        Me.LblOpen.Size = New System.Drawing.Size(64, 40)
        Me.LblOpen.TabIndex = 10
        Me.LblOpen.Text = "Open"
        Me.LblOpen.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbltime
        '
        Me.lbltime.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbltime.ForeColor = System.Drawing.Color.Black
        Me.lbltime.Image = CType(resources.GetObject("lbltime.Image"), System.Drawing.Image)
        Me.lbltime.Location = New System.Drawing.Point(216, 304)
        Me.lbltime.Name = "lbltime"
        Me.lbltime.Size = New System.Drawing.Size(75, 40)
        Me.lbltime.TabIndex = 11
        Me.lbltime.Text = "00:00/??:??"
        Me.lbltime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TimerCountSecs
        '
        Me.TimerCountSecs.Interval = 50
        '
        'Form1
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(592, 413)
        Me.Controls.Add(Me.lbltime)
        Me.Controls.Add(Me.LblOpen)
        Me.Controls.Add(Me.CheckLoop)
        Me.Controls.Add(Me.Pic_MNG)
        Me.Controls.Add(Me.Pic_Playing_NoFocus)
        Me.Controls.Add(Me.Pic_Playing_StopFocus)
        Me.Controls.Add(Me.Pic_Playing_PauseFocus)
        Me.Controls.Add(Me.Pic_Stopped_PlayFocus)
        Me.Controls.Add(Me.Pic_Stopped_NoFocus)
        Me.Controls.Add(Me.PicSlider)
        Me.Controls.Add(Me.PicBar)
        Me.Controls.Add(Me.Pic_SliderBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MNGer - MNG Player"
        Me.ResumeLayout(False)

    End Sub
End Class
