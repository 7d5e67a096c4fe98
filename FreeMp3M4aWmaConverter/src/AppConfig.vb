Public NotInheritable Class AppConfig

    Private Shared CONVERT_MP3_TO_MP3 As Integer = 1
    Private Shared CONVERT_FLAC_TO_MP3 As Integer = 4
    Private Shared CONVERT_AAC_TO_MP3 As Integer = 18
    Private Shared CONVERT_WAV_TO_MP3 As Integer = 8
    Private Shared CONVERT_WAV_TO_AAC As Integer = 9
    ''' <summary>
    ''' Shared by every instance, so all conversions use one output folder; empty until something
    ''' assigns it.
    ''' </summary>
    Friend Shared OutputFolder As String = String.Empty

    Private Shared bwritemp3 As Boolean
    Private Shared bwriteaac As Boolean
    Private Shared aacframecount As Integer
    Private Shared aacratio As Integer
    Private Shared aacdatarate As Integer
    ''' <summary>
    ''' Per instance, unlike the Shared settings above.
    ''' </summary>
    Private ProcessProgress As ProgressHandler

    Public Delegate Sub ProgressHandler(ByVal percent As Integer)

    Friend Shared SaveToSourceFolder As Boolean
    Friend Shared Priority As Integer = 5
    Friend Shared PresetName As String = String.Empty
    ''' <summary>
    ''' 0 converts to MP3, 1 to WMA.
    ''' </summary>
    Friend Shared SelectedFormat As Integer
    ''' <summary>
    ''' When on, OK in the tag editor shows the title in the list's title column.
    ''' </summary>
    Friend Shared TitleCheck As Boolean
    ''' <summary>
    ''' Index of the audio track chosen in the track chooser.
    ''' </summary>
    Friend Shared SelectedTrack As Integer
    ''' <summary>
    ''' Set by Cancel; the demuxers stop at their next block and the worker at its next file.
    ''' </summary>
    Friend Shared CancelRequested As Boolean
    Friend Shared Mp3 As New Mp3Options
    Friend Shared Ogg As New OggOptions
    Friend Shared Wma As New WmaOptions
    Friend Shared Timer As New TimerOptions

    ''' <summary>
    ''' The MP3 settings, in the order of setMp3Parameters: Size is the bit rate, Mode the channel
    ''' mode, Rate the sampling frequency, Variable 1 for VBR with Level the highest bit rate and
    ''' Prefix the method, as BuildMp3Key shows.
    ''' </summary>
    Friend NotInheritable Class Mp3Options
        Public Size As Integer = 128
        Public Mode As String = "Stereo"
        Public OffsetY As Integer
        Public OffsetX As Integer
        Public Height As Integer
        Public Width As Integer
        Public Variable As Integer
        Public Prefix As String = String.Empty
        Public Level As Integer = 320
        Public Caption As String = String.Empty
        Public Title As String = String.Empty
        Public Rate As Integer = 44100
        Public Flags As Integer
    End Class

    Friend NotInheritable Class OggOptions
        Public Size As Integer
        Public Channels As Integer
        Public Rate As Integer
        Public Level As Integer
        Public Quality As Integer
        Public UseFixed As Boolean
        Public UseVariable As Boolean
        Public FixedValue As Integer
    End Class

    ''' <summary>
    ''' The WMA settings: Size is the bit rate, as BuildWmaKey shows.
    ''' </summary>
    Friend NotInheritable Class WmaOptions
        Public Size As Integer = 128
        Public Channels As Integer = 2
        Public Rate As Integer = 44100
    End Class

    Friend NotInheritable Class TimerOptions
        Public FixedValue As Integer
        Public Size As Integer
        Public Mode As String = String.Empty
        Public Interval As String = String.Empty
        Public Enabled As Boolean
        Public UseFixed As Boolean
    End Class

End Class
