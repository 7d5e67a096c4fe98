Public NotInheritable Class ConversionOptions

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

End Class
