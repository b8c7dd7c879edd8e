Namespace BassLib2

    ''' <summary>
    ''' The parts of the BASS audio library (bass.dll) that play the MP3 soundtrack.
    ''' </summary>
    Public Class Bass

        ''' <summary>
        ''' Each enum holds only the one value these calls pass, so the declarations below can take
        ''' typed arguments instead of bare integers.
        ''' </summary>
        Public Enum Bass_Device
            Device_Default = 2
        End Enum

        Public Enum BassConfigOptions
            BASS_CONFIG_GVOL_STREAM = 5
        End Enum

        Public Enum StreamCreateFile
            BASS_CREATEFILE_DEFAULT = 0
        End Enum

        ''' <summary>
        ''' Boolean arguments and results are marshaled as 4-byte Win32 BOOL values.
        ''' </summary>
        Declare Function BASS_Init Lib "bass.dll" (ByVal device As Integer, ByVal freq As Integer, ByVal flags As Bass_Device, ByVal win As IntPtr, ByVal dsguid As IntPtr) As Boolean
        Declare Function BASS_SetConfig Lib "bass.dll" (ByVal opt As BassConfigOptions, ByVal value As Integer) As Boolean
        ''' <summary>
        ''' file is marshaled as an ANSI string, as for any Declare without a Unicode modifier; the
        ''' Integer returned is the handle that the play, pause, stop and free calls below take.
        ''' </summary>
        Declare Function BASS_StreamCreateFile Lib "bass.dll" (ByVal mem As Boolean, ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As StreamCreateFile) As Integer
        Declare Function BASS_ChannelPlay Lib "bass.dll" (ByVal handle As Integer, ByVal restart As Boolean) As Boolean
        Declare Function BASS_ChannelPause Lib "bass.dll" (ByVal handle As Integer) As Boolean
        Declare Function BASS_ChannelStop Lib "bass.dll" (ByVal handle As Integer) As Boolean
        Declare Function BASS_StreamFree Lib "bass.dll" (ByVal handle As Integer) As Boolean

    End Class

End Namespace
