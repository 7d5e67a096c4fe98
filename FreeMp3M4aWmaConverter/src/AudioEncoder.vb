' Declares the state of an audio encoder, with no methods present: public settings and position
' fields, an output FileStream with its BinaryWriter, and counters shared by every instance. It
' also holds read-only codes filled by ParseCode as each instance is created. Private structures
' describe decoded header values, a four-byte signature, tagged frame headers and per-stream
' properties. StreamInfo embeds ByteQuad as its Signature, and _header and _streams hold
' HeaderInfo and StreamInfo values for the instance.
Imports System.IO

Partial Public NotInheritable Class AudioEncoder

    Public IsEnabled As Boolean
    Public IsRunning As Boolean
    Public Label As String = String.Empty
    Public Offset As Long = 0
    Public Tag As Object
    Public MinimumValue As Long = -29
    Public SentinelValue As Long = -9999
    Public StartPosition As Long = 0
    Public CurrentIndex As Long = -1

    Private _compteurid3 As Integer
    Private bDefaultLameTagWithMp3Settings As Boolean = False
    Private _encoderTag As String = ""
    Private _encoderVersion As String = ""
    Private _encoderFallback As String = ""
    Private bpreAudioInputReached As Boolean = False
    Private m_TotalBytesRead As Long = 0
    Private _headerFound As Boolean
    ''' <summary>
    ''' Upper bound 12 gives 13 bytes, indexed 0 to 12; _trailerBytes has the same size.
    ''' </summary>
    Private _headerBytes(12) As Byte
    ''' <summary>
    ''' Both start as Nothing, so a write before they are assigned would throw
    ''' NullReferenceException.
    ''' </summary>
    Private m_pFile As FileStream = Nothing
    Private m_pWriter As BinaryWriter = Nothing
    Private _isWriting As Boolean = False
    Private byteSilenceCounter As Integer = 0
    Private _trailerBytes(12) As Byte
    Private _dataPosition As Long = 0
    Public ToolName As String = ""

    ''' <summary>
    ''' Shared, so these three counters exist once per process, and every AudioEncoder instance
    ''' reads and changes the same values.
    ''' </summary>
    Private Shared _frameCounter As Integer
    Private Shared _fileCounter As Integer
    Private Shared _errorCounter As Integer

    Private _progress As ProgressCallback
    Private _header As HeaderInfo
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until code allocates it.
    ''' </summary>
    Private _streams() As StreamInfo

    Private ReadOnly lame392 As String = ""
    Private ReadOnly lame3995 As String = ""
    Private ReadOnly lame396 As String = ""

    ''' <summary>
    ''' Evaluated once per instance at creation; ReadOnly lets only a constructor reassign them
    ''' afterwards.
    ''' </summary>
    Private ReadOnly LAME_ID3_CRC_NOT_INIT As Integer = ParseCode("")
    Private ReadOnly LAME_ID3_CRC_ERR As Integer = ParseCode("")
    Private ReadOnly LAME_ID3_CRC_OK As Integer = ParseCode("")

    Public ReadOnly SampleRateCode As Integer = ParseCode("")
    Public ReadOnly BitrateCode As Integer = ParseCode("")
    Public ReadOnly ChannelCode As Integer = ParseCode("")
    Public ReadOnly LayerCode As Integer = ParseCode("")
    Public ReadOnly EmphasisCode As Integer = ParseCode("")
    Public ReadOnly CrcCode As Integer = ParseCode("")
    Public ReadOnly PaddingCode As Integer = ParseCode("")
    Public ReadOnly CopyrightCode As Integer = ParseCode("")
    Public ReadOnly OriginalCode As Integer = ParseCode("")
    Public ReadOnly PrivateCode As Integer = ParseCode("")
    Public ReadOnly ModeCode As Integer = ParseCode("")
    Public ReadOnly ExtensionCode As Integer = ParseCode("")
    Public ReadOnly FrameLengthCode As Integer = ParseCode("")
    Public ReadOnly HeaderCode As Integer = ParseCode("")
    Public ReadOnly SyncCode As Integer = ParseCode("")
    Public ReadOnly VersionCode As Integer = ParseCode("")
    ''' <summary>
    ''' The only code here set from a literal instead of ParseCode.
    ''' </summary>
    Public ReadOnly QualityCode As Integer = 85
    Public ReadOnly ProfileCode As Integer = ParseCode("")

    Private elapsedSecs As Double
    Private m_nextframe_at_end As Integer
    Private _frameIndex As Integer
    Private _frameCount As Integer
    Private _bitrateSum As Integer
    Private _sampleCount As Integer
    Private endOfBuffer_Position As String
    Private endOfBuffer_Size As Double
    Private beginDString As String
    Private lengthOfBuffer_Size As Double
    Private _endString As String
    Private _channelCount As Integer
    Private _sampleRate As Integer
    Private _bitrate As Integer
    Private _durationSeconds As Integer

    ''' <summary>
    ''' Callback type for _progress; it passes one Integer named percent.
    ''' </summary>
    Public Delegate Sub ProgressCallback(ByVal percent As Integer)

    ''' <summary>
    ''' One Integer per header field, matching the SyncCode to FrameLengthCode names above.
    ''' </summary>
    Private Structure HeaderInfo
        Dim Sync As Integer
        Dim Version As Integer
        Dim Layer As Integer
        Dim Crc As Integer
        Dim Bitrate As Integer
        Dim SampleRate As Integer
        Dim Padding As Integer
        Dim PrivateBit As Integer
        Dim Mode As Integer
        Dim ModeExtension As Integer
        Dim Copyright As Integer
        Dim Original As Integer
        Dim Emphasis As Integer
        Dim FrameLength As Integer
    End Structure

    Private Structure ByteQuad
        Dim B0 As Byte
        Dim B1 As Byte
        Dim B2 As Byte
        Dim B3 As Byte
    End Structure

    ''' <summary>
    ''' Four identifier bytes, a size, a data offset and four flag bytes.
    ''' </summary>
    Private Structure FrameHeader
        Dim IdByte1 As Byte
        Dim IdByte2 As Byte
        Dim IdByte3 As Byte
        Dim IdByte4 As Byte
        Dim Size As Integer
        Dim DataOffset As Integer
        Dim Flag1 As Byte
        Dim Flag2 As Byte
        Dim Flag3 As Byte
        Dim Flag4 As Byte
    End Structure

    Private Structure StreamInfo
        Dim Index As Integer
        Dim Offset As Integer
        Dim Length As Integer
        Dim TypeCode As Byte
        Dim Flags As Byte
        Dim SampleRate As Integer
        Dim Channels As Integer
        Dim Bitrate As Integer
        Dim FrameCount As Integer
        Dim Duration As Integer
        Dim Start As Integer
        ''' <summary>
        ''' End is a Visual Basic keyword, so the field name must be bracketed.
        ''' </summary>
        Dim [End] As Integer
        Dim Size As Integer
        Dim Signature As ByteQuad
    End Structure

End Class
