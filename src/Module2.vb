''' <summary>
''' Shared module-level state for the program: playback state, window and toolbar flags, mouse
''' position, running times, current and previous filenames, and a user32 key-state function.
''' </summary>
Module Module2

    Public Enum Type_PlayState
        Stopped
        Playing
        Paused
        Open
        Dragged
    End Enum

    Public FullScreen As Boolean = False
    Public FixAspect As Boolean = False

    Public DisableToolbar As Boolean = False

    Public HideMouse As Boolean = False

    Public HasRan As Boolean = False

    Public MinusHeight As Integer = 80
    Public runningtime As Integer
    ''' <summary>
    ''' In VB.NET both MousePosX and MousePosY are typed Integer by this single As clause.
    ''' </summary>
    Public MousePosX, MousePosY As Integer
    Public totalrunningtime As Integer
    Public DoneDrag As Boolean = False
    Public Playstate, OldPlaystate As Type_PlayState
    Public Filename, LastFilename As String
    Public LastKeyPressed As Boolean = False
    ''' <summary>
    ''' These are the standard Windows virtual-key codes for the left mouse button and Escape, meant
    ''' as arguments to GetAsyncKeyState.
    ''' </summary>
    Public Const VK_LBUTTON = 1
    Public Const VK_ESCAPE = 27
    Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Integer
    Public DoOpen As Boolean = False
End Module
