' Reads a RIFF AVI file as a tree of chunks and lists. It can check that a file is an AVI and
' learn whether it has audio (isfileAVI), or copy the audio stream's data chunks into a separate
' output file (convert). Both entry points read the 12-byte RIFF header, then loop over
' readElement. readElement reads an id and a size, descends into selected LIST chunks through
' ProcessAVIList and readSubElement, and hands every other chunk to ProcessAVIChunk to decode or
' skip. Stream header (strh), format (strf) and JUNK chunks fill shared fields in order: current
' stream index, stream type, output format and the data chunk id to look for; chunks with that id
' are written out, with a 7-byte ADTS header first when the format is AAC.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Runtime.InteropServices

Public Class aviDemuxer

    ''' <summary>
    ''' False while isfileAVI scans and True during convert; it decides whether strf chunks are
    ''' decoded, whether JUNK chunks are read for a data chunk id and whether audio data chunks are
    ''' written.
    ''' </summary>
    Private scanRawboolean As Boolean = False

    ''' <summary>
    ''' Shared by every instance: DecodeAVIStreamFormat sets these three ADTS fields from the audio
    ''' strf chunk and writeAACHeader writes them into each frame header, so conversions on
    ''' different instances at the same time would overwrite each other's values.
    ''' </summary>
    Private Shared _channelConfig As Integer

    Private Shared _sampleRateIndex As Integer

    Private Shared _aacProfile As Integer

    Private _bitReporter As Long = 0


    ''' <summary>
    ''' Mirrors the 16-byte start of a wave format chunk; each 16-bit field is held as a low byte
    ''' and a high byte, which getIntFrom2Byte joins, so the two integer fields fall at offsets 4
    ''' and 8 with no padding.
    ''' </summary>
    Private Structure STREAMFORMAT
        Dim wFormatTag01 As Byte
        Dim wFormatTag02 As Byte
        Dim wChannels01 As Byte
        Dim wChannels02 As Byte
        Dim dwSamplesPerSec As Integer
        Dim dwAvgBytesPerSec As Integer
        Dim wBlockAlign01 As Byte
        Dim wBlockAlign02 As Byte
        Dim wBitsPerSample01 As Byte
        Dim wBitsPerSample02 As Byte
    End Structure

    ''' <summary>
    ''' Fourteen 32-bit fields, 56 bytes, filled from the avih chunk; readChunk pads a shorter chunk
    ''' with zeros to that size before marshalling.
    ''' </summary>
    Private Structure AVIMAINHEADER
        Dim dwMicroSecPerFrame As Integer
        Dim dwMaxBytesPerSec As Integer
        Dim dwPaddingGranularity As Integer
        Dim dwFlags As Integer
        Dim dwTotalFrames As Integer
        Dim dwInitialFrames As Integer
        Dim dwStreams As Integer
        Dim dwSuggestedBufferSize As Integer
        Dim dwWidth As Integer
        Dim dwHeight As Integer
        Dim dwReserved0 As Integer
        Dim dwReserved1 As Integer
        Dim dwReserved2 As Integer
        Dim dwReserved3 As Integer
    End Structure

    ''' <summary>
    ''' Filled from each strh chunk by marshalling; fccType is compared against the stream type
    ''' codes, and fccHandler is overwritten with the audio format tag once the matching strf chunk
    ''' is decoded.
    ''' </summary>
    Private Structure AVISTREAMHEADER
        Dim fccType As Integer
        Dim fccHandler As Integer
        Dim dwFlags As Integer
        Dim wPriority As Byte
        Dim wLanguage As Byte
        Dim dwInitialFrames As Integer
        Dim dwScale As Integer
        Dim dwRate As Integer
        Dim dwStart As Integer
        Dim dwLength As Integer
        Dim dwSuggestedBufferSize As Integer
        Dim dwQuality As Integer
        Dim dwSampleSize As Integer
        Dim rcFrame As RECT
    End Structure

    Private Structure RECT

        Dim left As Byte
        Dim top As Byte
        Dim right As Byte
        Dim bottom As Byte
    End Structure


    ''' <summary>
    ''' Index into MYSTREAMS of the stream whose strh was read last, -1 before any; strf and JUNK
    ''' handling apply to that stream.
    ''' </summary>
    Private CurrentStream As Integer

    ' Size of a DWORD and two DWORDs
    Private Const DWORDSIZE As Integer = 4
    ''' <summary>
    ''' Length of a chunk id plus its size field; fewer bytes than this left means no further chunk
    ''' header can be read.
    ''' </summary>
    Private Const TWODWORDSSIZE As Integer = 8

    Private ReadOnly RIFF4CC As String = "RIFF"
    Private ReadOnly RIFX4CC As String = "RIFX"
    Private ReadOnly LIST4CC As String = "LIST"

    ' Form Types
    Private ReadOnly ckidAVI As Integer = ToFourCC("AVI ")
    ''' <summary>
    ''' Like the other ids here, this is packed by ToFourCC into the same integer
    ''' BitConverter.ToInt32 yields from the four bytes on disk, so ids read from the file compare
    ''' directly.
    ''' </summary>
    Private ReadOnly ckidWAV As Integer = ToFourCC("WAVE")
    Private ReadOnly ckidRMID As Integer = ToFourCC("RMID")

    ' The list of stream types

    Public ReadOnly streamtypeVIDEO As Integer = ToFourCC("vids")
    Public ReadOnly streamtypeAUDIO As Integer = ToFourCC("auds")
    Public ReadOnly streamtypeMIDI As Integer = ToFourCC("mids")
    Public ReadOnly streamtypeTEXT As Integer = ToFourCC("txts")

    ' The Main AVI header list
    Public ReadOnly ckidAVIHeaderList As Integer = ToFourCC("hdrl")
    Public ReadOnly ckidMainAVIHeader As Integer = ToFourCC("avih")
    Public ReadOnly ckidODML As Integer = ToFourCC("odml")
    Public ReadOnly ckidAVIExtHeader As Integer = ToFourCC("dmlh")

    ' The Streams list
    Public ReadOnly ckidAVIStreamList As Integer = ToFourCC("strl")
    Public ReadOnly ckidAVIStreamHeader As Integer = ToFourCC("strh")

    Public ReadOnly ckidStreamFormat As Integer = ToFourCC("strf")


    ' The index is optional
    Public ReadOnly ckidAVIOldIndex As Integer = ToFourCC("idx1")
    Public ReadOnly ckidAVIIndex As Integer = ToFourCC("indx")
    Public ReadOnly ckidINFOList As Integer = ToFourCC("INFO")
    Public ReadOnly ckidAVIISFT As Integer = ToFourCC("ISFT")
    Public ReadOnly ckidAVIJUNK As Integer = ToFourCC("JUNK")
    ''' <summary>
    ''' Compared, together with 80, against the 16-bit format tag from strf to choose MP3 output;
    ''' unlike the other ids it is a plain number, not a packed four-character code.
    ''' </summary>
    Public ReadOnly ckidMP3 As Integer = 85
    Public ReadOnly ckidWaveFMT As Integer = ToFourCC("fmt ")
    ''' <summary>
    ''' Set by DecodeAVIStream when a strh of the matching type is read; neither isfileAVI nor
    ''' convert clears them.
    ''' </summary>
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    ''' <summary>
    ''' Empty until an audio strf chunk is decoded; "AAC" sends each audio data chunk through
    ''' writeAACHeader, any other value copies the chunk unchanged.
    ''' </summary>
    Public mOutFormat As String = ""
#Region "events"

    ''' <summary>
    ''' Raised with 1 once for each audio data chunk written during convert.
    ''' </summary>
    Event working(ByVal done As Integer)

#End Region
    Public audioFormat As Object

    ''' <summary>
    ''' Resets the caller-supplied audioFormat object through a late-bound call, which Option Strict
    ''' Off permits; audioFormat must already refer to an object that has setTotalFrames.
    ''' </summary>
    Public Sub release()

        audioFormat.setTotalFrames(0)
    End Sub

    Public mTotalAudioSamples As Long = 0
    ''' <summary>
    ''' Packs four characters with the first in the lowest byte, e.g. "AVI " gives &amp;H20495641,
    ''' the value BitConverter.ToInt32 returns for those bytes on a little-endian machine; any other
    ''' length throws.
    ''' </summary>
    Public Shared Function ToFourCC(ByVal FourCC As String) As Integer

        If Not 4 = FourCC.Length Then

            Throw New Exception("FourCC strings must be 4 characters long " & FourCC)

        End If
        Return AscW(FourCC.Chars(3)) << 24 Or AscW(FourCC.Chars(2)) << 16 Or AscW(FourCC.Chars(1)) << 8 Or AscW(FourCC.Chars(0))

    End Function

    Private m_frameRate As Double
    Private m_maxBitRate As Integer
    Private m_totalFrames As Integer
    Private m_numStreams As Integer
    Private m_width As Integer
    Private m_height As Integer
    Private m_isft As String
    Private m_vidDataRate As Double
    Private m_vidHandler As String
    Private m_audDataRate As Double
    Private m_audHandler As String
    Private m_numChannels As Integer
    Private m_samplesPerSec As Integer
    Private m_bitsPerSec As Integer
    Private m_bitsPerSample As Integer

    ''' <summary>
    ''' Checks the RIFF header and walks the top-level chunks with scanRawboolean False, so strf,
    ''' JUNK and audio data are not decoded; returns True for any RIFF or RIFX file whose form type
    ''' is AVI, whether or not audio was found, and False for another header or any exception.
    ''' </summary>
    Public Function isfileAVI(ByVal input As String) As Boolean
        ' Create input file
        Dim fis As FileStream = Nothing
        Dim dis As BinaryReader = Nothing

        CurrentStream = -1

        scanRawboolean = False

        Try
            ' Create input file stream
            fis = New FileStream(input, FileMode.Open, FileAccess.Read)
            dis = New BinaryReader(fis)
            ' The remaining count starts from the real file length rather than the RIFF size
            ' field, and each read subtracts what it consumed.
            Dim fileSize As Long = fis.Length
            Dim fileLeft As Long = fileSize
            Dim Block() As Byte

            ' Read id (eg RIFF)
            Block = dis.ReadBytes(4)
            Dim groupId As Integer
            groupId = BitConverter.ToInt32(Block, 0)        ' group id
            fileLeft = fileLeft - 4


            ' Read size
            Block = dis.ReadBytes(4)
            Dim fileGroupSize As Integer
            fileGroupSize = BitConverter.ToInt32(Block, 0)
            fileLeft = fileLeft - 4

            ' Read file Type (eg. WAVE or RMID)

            Block = dis.ReadBytes(4)
            Dim formType As Integer
            formType = BitConverter.ToInt32(Block, 0)
            fileLeft = fileLeft - 4

            If ((groupId = ToFourCC(RIFF4CC) Or groupId = ToFourCC(RIFX4CC)) And (formType = ckidAVI)) Then
                ' While there is something in our "file"
                While (fileLeft > 0)
                    ' Stops at the first chunk that cannot be read, and also as soon as HASAudio
                    ' is True, since that is all the check needs.
                    If Not readElement(fileLeft, fis, dis) Or HASAudio Then Exit While
                End While

                ' Close the input file
                dis.Close()
                fis.Close()


                Return True
            Else

                dis.Close()
                fis.Close()
                Return False
            End If
        Catch e As Exception
            ' close our resources
            If dis IsNot Nothing Then dis.Close()
            If fis IsNot Nothing Then fis.Close()

            Return False

        End Try
    End Function

    Private mFirstFrame As Boolean = True

    ''' <summary>
    ''' Walks the same chunk tree with scanRawboolean True, so the audio format is decoded and each
    ''' audio data chunk is written to output, which FileMode.Create creates or truncates. Returns
    ''' False for a non-AVI header, a walk that ends early, an unsupported audio format (thrown in
    ''' DecodeAVIStreamFormat and caught here) or any other exception.
    ''' </summary>
    Public Function convert(ByVal input As String, ByVal output As String) As Boolean
        ' Create input file
        Dim fis As FileStream = Nothing
        Dim dis As BinaryReader = Nothing


        mFirstFrame = True
        CurrentStream = -1
        scanRawboolean = True
        Try
            ' Create input file stream
            fis = New FileStream(input, FileMode.Open, FileAccess.Read)
            dis = New BinaryReader(fis)
            ' dos and fos are fields, not locals, because ProcessAVIChunk and writeAACHeader write
            ' through them while the walk runs.
            fos = New FileStream(output, FileMode.Create)
            dos = New BinaryWriter(fos)
            Dim fileSize As Long = fis.Length

            Dim fileLeft As Long = fileSize

            Dim Block() As Byte

            ' Read id (eg RIFF)
            Block = dis.ReadBytes(4)
            Dim groupId As Integer
            groupId = BitConverter.ToInt32(Block, 0)        ' group id
            fileLeft = fileLeft - 4


            ' Read size
            Block = dis.ReadBytes(4)
            Dim fileGroupSize As Integer
            fileGroupSize = BitConverter.ToInt32(Block, 0)
            fileLeft = fileLeft - 4

            ' Read file Type (eg. WAVE or RMID)

            Block = dis.ReadBytes(4)
            Dim formType As Integer
            formType = BitConverter.ToInt32(Block, 0)
            fileLeft = fileLeft - 4

            If ((groupId = ToFourCC(RIFF4CC) Or groupId = ToFourCC(RIFX4CC)) And (formType = ckidAVI)) Then
                ' While there is something in our "file"
                While (fileLeft > 0 And Not AppConfig.CancelRequested)
                    If Not readElement(fileLeft, fis, dis) Then

                        ' Close the input file
                        dos.Close()
                        fos.Close()
                        dis.Close()
                        fis.Close()

                        Return False

                    End If
                End While
            Else

                dos.Close()
                fos.Close()

                ' Close the input file
                dis.Close()
                fis.Close()

                Return False

            End If


            ' Close the input file
            dos.Close()
            fos.Close()
            dis.Close()
            fis.Close()

            Return True

        Catch e As Exception

            ' close our resources
            If dos IsNot Nothing Then dos.Close()
            If fos IsNot Nothing Then fos.Close()
            If dis IsNot Nothing Then dis.Close()
            If fis IsNot Nothing Then fis.Close()
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Descends into hdrl, strl, INFO and one more list id given as a literal, reading sub-elements
    ''' until size is used up or one fails; any other list is skipped whole by seeking. size
    ''' excludes the 4-byte list type already read.
    ''' </summary>
    Private Sub ProcessAVIList(ByVal FourCC As Integer, ByRef size As Long, ByVal fis As FileStream, ByVal dis As BinaryReader)
        If AppConfig.CancelRequested Then Return

        If ckidAVIHeaderList = FourCC Or ckidAVIStreamList = FourCC Or ckidINFOList = FourCC Or &H69766F6D = FourCC Then
            While size > 0
                If Not readSubElement(size, fis, dis) Then Exit While
            End While
        Else
            ' skip it
            skipData(size, fis)
        End If
    End Sub


    ''' <summary>
    ''' Same logic as readElement, used by ProcessAVIList for the chunks inside a list; left is
    ''' reduced the same way.
    ''' </summary>
    Private Function readSubElement(ByRef left As Long, ByVal fis As FileStream, ByVal dis As BinaryReader) As Boolean

        If left < TWODWORDSSIZE Then
            ' this is the end of the VALID data

            skipData(left, fis)
            Return False

        End If

        ' Nothing converts to False here, so cancellation stops the enclosing loop.
        If AppConfig.CancelRequested Then Return Nothing

        Dim Block() As Byte

        ' Read element id
        Block = dis.ReadBytes(4)
        Dim elementId As Integer
        elementId = BitConverter.ToInt32(Block, 0)
        left = left - 4

        ' Read element size
        Block = dis.ReadBytes(4)

        Dim elementSize As Integer
        elementSize = BitConverter.ToInt32(Block, 0)
        left = left - 4

        If ToFourCC(LIST4CC) = elementId Then
            inStreamDecodeHeader = False

            Block = dis.ReadBytes(4)
            ' list is a compound element (has an id and sub-elements)

            elementId = BitConverter.ToInt32(Block, 0)
            ' elementSize counts the 4-byte list type just read, so the body passed on is 4 bytes
            ' shorter; left then drops by the whole elementSize, which together with the 8 header
            ' bytes accounts for the full list.
            ProcessAVIList(elementId, elementSize - 4, fis, dis)

            left = left - elementSize
        Else
            Dim bytesRead As Long
            bytesRead = elementSize

            ' since everything is pad byte aligned we only
            ' modify the left variable for reading purposes
            If Not 0 = (elementSize And 1) Then
                bytesRead = bytesRead + 1
            End If

            ProcessAVIChunk(elementId, elementSize, bytesRead, fis, dis)

            left = left - bytesRead

        End If
        Return True

    End Function

    ''' <summary>
    ''' Reads one chunk header and dispatches it, decreasing left by everything consumed: 8 header
    ''' bytes plus the list size, or plus the chunk size rounded up to even. Returns False when
    ''' fewer than 8 bytes remain, after seeking past them, or when cancellation is requested.
    ''' </summary>
    Private Function readElement(ByRef left As Long, ByVal fis As FileStream, ByVal dis As BinaryReader) As Boolean

        If left < TWODWORDSSIZE Then
            ' this is the end of the VALID data
            skipData(left, fis)

            Return False

        End If

        If AppConfig.CancelRequested Then Return Nothing

        Dim Block() As Byte

        ' Read element id

        Block = dis.ReadBytes(4)
        Dim elementId As Integer
        elementId = BitConverter.ToInt32(Block, 0)
        left = left - 4

        ' Read element size

        Block = dis.ReadBytes(4)

        Dim elementSize As Integer
        elementSize = BitConverter.ToInt32(Block, 0)
        left = left - 4


        If ToFourCC(LIST4CC) = elementId Then
            inStreamDecodeHeader = False

            Block = dis.ReadBytes(4)
            ' list is a compound element (has an id and sub-elements)

            elementId = BitConverter.ToInt32(Block, 0)
            ProcessAVIList(elementId, elementSize - 4, fis, dis)

            left = left - elementSize
        Else
            Dim bytesRead As Long
            bytesRead = elementSize

            ' since everything is pad byte aligned we only
            ' modify the left variable for reading purposes
            If Not 0 = (elementSize And 1) Then
                ' A 7-byte chunk occupies 8 bytes in the file, so bytesRead becomes 8 while
                ' elementSize stays 7 for the data itself.
                bytesRead = bytesRead + 1
            End If

            ProcessAVIChunk(elementId, elementSize, bytesRead, fis, dis)

            left = left - bytesRead

        End If
        Return True

    End Function


    ''' <summary>
    ''' Marshals the avih chunk into AVIHEADER; the whole padded chunk is consumed, so reading stays
    ''' aligned on the next chunk even when the chunk is longer than the structure. Also empties
    ''' MYSTREAMS so the stream headers that follow start a new list.
    ''' </summary>
    Private Sub DecodeAVIHeader(ByVal size As Long, ByVal paddedLength As Long, ByVal fis As FileStream, ByVal dis As BinaryReader)

        Dim stAvi As AVIMAINHEADER
        Dim Block() As Byte

        Block = readChunk(paddedLength, Marshal.SizeOf(stAvi.GetType), fis, dis)

        ' pin the memory and do the translation
        Dim hGlobalHeader As GCHandle = GCHandle.Alloc(Block, GCHandleType.Pinned)

        AVIHEADER = DirectCast(Marshal.PtrToStructure(hGlobalHeader.AddrOfPinnedObject, stAvi.GetType), AVIMAINHEADER)

        ReDim MYSTREAMS(-1)

        ' cleanup
        hGlobalHeader.Free()


    End Sub

    Private AVIHEADER As AVIMAINHEADER
    Private MYSTREAMS() As AVISTREAMHEADER

    ''' <summary>
    ''' Marks that a strh has been seen so a following JUNK chunk may name the data chunk id, stores
    ''' the marshalled header at the next stream index, and records whether the file has video or
    ''' audio.
    ''' </summary>
    Private Sub DecodeAVIStream(ByVal size As Long, ByVal paddedLength As Long, ByVal fis As FileStream, ByVal dis As BinaryReader)
        inStreamDecodeHeader = True

        Dim stStm As AVISTREAMHEADER
        Dim Block() As Byte

        Block = readChunk(paddedLength, Marshal.SizeOf(stStm.GetType), fis, dis)
        CurrentStream += 1
        ' Grows the array by one entry per strh; ReDim Preserve keeps the earlier headers.
        If MYSTREAMS Is Nothing OrElse CurrentStream >= MYSTREAMS.Length Then
            ReDim Preserve MYSTREAMS(CurrentStream)
        End If
        ' pin the memory and do the translation
        Dim hGlobalStream As GCHandle = GCHandle.Alloc(Block, GCHandleType.Pinned)
        MYSTREAMS(CurrentStream) = DirectCast(Marshal.PtrToStructure(hGlobalStream.AddrOfPinnedObject, stStm.GetType), AVISTREAMHEADER)
        hGlobalStream.Free()

        If (MYSTREAMS(CurrentStream).fccType = streamtypeVIDEO) Then
            HASVideo = True
        ElseIf (MYSTREAMS(CurrentStream).fccType = streamtypeAUDIO) Then
            HASAudio = True
        End If


    End Sub

    ''' <summary>
    ''' Chunk ids carrying the video and audio data; a JUNK chunk after a strh can replace them, and
    ''' ProcessAVIChunk writes chunks whose id equals audioTitle.
    ''' </summary>
    Private videoTitle As String = "00dc"
    Private audioTitle As String = "01wb"

    Private audioTitlesub As String = "00dc"

    ''' <summary>
    ''' True between a strh chunk and the next LIST header or processed JUNK chunk.
    ''' </summary>
    Private inStreamDecodeHeader As Boolean = False

    ''' <summary>
    ''' Joins a low and a high byte into a 16-bit value by padding them to four little-endian bytes,
    ''' e.g. &amp;HFF and &amp;H00 give 255.
    ''' </summary>
    Private Function getIntFrom2Byte(ByVal byte1 As Byte, ByVal byte2 As Byte) As Integer
        Dim cbyts(3) As Byte
        cbyts(0) = byte1
        cbyts(1) = byte2
        cbyts(2) = 0
        cbyts(3) = 0

        Return BitConverter.ToInt32(cbyts, 0)
    End Function
    ''' <summary>
    ''' Maps a sample rate to the 4-bit sampling frequency index of the ADTS header, e.g. 44100
    ''' gives 4; a rate not listed falls through and returns the Integer default 0, the same as
    ''' 96000.
    ''' </summary>
    Public Shared Function getIndexFromSampleRate(ByVal rate As Integer) As Integer

        Select Case (rate)
            Case 96000
                Return 0
            Case 88200
                Return 1
            Case 64000
                Return 2
            Case 48000
                Return 3
            Case 44100
                Return 4
            Case 32000
                Return 5
            Case 24000
                Return 6
            Case 22050
                Return 7
            Case 16000
                Return 8
            Case 12000
                Return 9
            Case 11025
                Return 10
            Case 8000
                Return 11
        End Select
    End Function

    ''' <summary>
    ''' Marshals the strf chunk and, only when it belongs to an audio stream, chooses mOutFormat
    ''' from its 16-bit format tag; for AAC it also sets the ADTS profile, sampling index and
    ''' channel configuration. A tag outside the listed values throws, which ends convert with
    ''' False.
    ''' </summary>
    Private Sub DecodeAVIStreamFormat(ByVal size As Long, ByVal paddedLength As Long, ByVal fis As FileStream, ByVal dis As BinaryReader)
        Dim stSFStruct As STREAMFORMAT
        Dim Block() As Byte

        Block = readChunk(paddedLength, Marshal.SizeOf(stSFStruct.GetType), fis, dis)

        Dim hGlobalSF As GCHandle = GCHandle.Alloc(Block, GCHandleType.Pinned)
        stSFStruct = DirectCast(Marshal.PtrToStructure(hGlobalSF.AddrOfPinnedObject, stSFStruct.GetType), STREAMFORMAT)
        hGlobalSF.Free()

        If CurrentStream < 0 OrElse MYSTREAMS Is Nothing OrElse CurrentStream >= MYSTREAMS.Length Then Return
        If Not MYSTREAMS(CurrentStream).fccType = streamtypeAUDIO Then Return

        ' This local shadows the public audioFormat field, which is left unchanged here.
        Dim audioFormat As Integer

        audioFormat = getIntFrom2Byte(stSFStruct.wFormatTag01, stSFStruct.wFormatTag02)

        MYSTREAMS(CurrentStream).fccHandler = audioFormat

        ' Six format tags are treated as AAC; the profile field value 1 and the low byte of the
        ' channel count go straight into the ADTS header.
        If audioFormat = &HB0 Or audioFormat = &HFF Or audioFormat = &H180 Or audioFormat = &H4143 Or audioFormat = &H706D Or audioFormat = &HA106 Then
            mOutFormat = "AAC"
            _aacProfile = 1
            _sampleRateIndex = getIndexFromSampleRate(stSFStruct.dwSamplesPerSec)
            _channelConfig = stSFStruct.wChannels01
        ElseIf MYSTREAMS(CurrentStream).fccHandler = 8192 Then
            mOutFormat = "AC3"
        ElseIf MYSTREAMS(CurrentStream).fccHandler = ckidMP3 Or MYSTREAMS(CurrentStream).fccHandler = 80 Then
            mOutFormat = "MP3"

        ElseIf MYSTREAMS(CurrentStream).fccHandler = 1 Then
            mOutFormat = "WAV"
        Else
            Throw New Exception("Unssuported Audio format. Only MP3, AAC, AC3 in AVI file is supported")

        End If
    End Sub


    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1

    ''' <summary>
    ''' Dispatches one non-list chunk by id and consumes paddedLength bytes so the next read starts
    ''' at a chunk header: header chunks are decoded, the data chunk id may be taken from JUNK,
    ''' audio data chunks are written in convert, and other chunks are skipped by seeking.
    ''' </summary>
    Private Sub ProcessAVIChunk(ByVal FourCC As Long, ByRef size As Long, ByRef paddedLength As Long, ByVal fis As FileStream, ByVal dis As BinaryReader)

        If ckidMainAVIHeader = FourCC Then
            ' This is the AVI header section

            DecodeAVIHeader(size, paddedLength, fis, dis)

        ElseIf ckidAVIStreamHeader = FourCC Then
            ' This is an AVI stream header

            DecodeAVIStream(size, paddedLength, fis, dis)

        ElseIf ckidStreamFormat = FourCC Then

            If scanRawboolean Then
                ' This is a stream format structure
                DecodeAVIStreamFormat(size, paddedLength, fis, dis)

            Else
                skipData(paddedLength, fis)
            End If
        ElseIf ckidAVIOldIndex = FourCC Then

            skipData(paddedLength, fis)
        ElseIf ckidAVIIndex = FourCC Then

            skipData(paddedLength, fis)
        ElseIf ckidAVIISFT = FourCC Then


            skipData(paddedLength, fis)
        ElseIf ckidAVIJUNK = FourCC Then

            ' This branch uses only a JUNK chunk in a stream list after its strh.
            ' inStreamDecodeHeader is cleared at every LIST and after one such JUNK. Bytes 8 to 11
            ' become the data chunk id for that stream; 0 or 1, or a JUNK too short to hold them,
            ' keeps the default id.
            If (scanRawboolean And inStreamDecodeHeader) Then

                Dim Block() As Byte
                Block = readChunk(paddedLength, 12, fis, dis)

                Dim Tracknumber As Integer
                Dim cbyts(3) As Byte
                cbyts(0) = Block(8)
                cbyts(1) = Block(9)
                cbyts(2) = Block(10)
                cbyts(3) = Block(11)

                Tracknumber = BitConverter.ToInt32(cbyts, 0)

                If MYSTREAMS(CurrentStream).fccType = streamtypeVIDEO Then
                    videoTitle = FromFourCC(Tracknumber)
                    If Tracknumber = 0 Or Tracknumber = 1 Then
                        videoTitle = "00dc"
                    End If

                ElseIf MYSTREAMS(CurrentStream).fccType = streamtypeAUDIO Then
                    audioTitle = FromFourCC(Tracknumber)
                    If Tracknumber = 0 Or Tracknumber = 1 Then
                        audioTitle = "01wb"
                    End If

                End If
                inStreamDecodeHeader = False
            Else
                skipData(paddedLength, fis)
            End If
        ElseIf FromFourCC(FourCC) = audioTitle Then
            If scanRawboolean Then

                Dim Block() As Byte

                ' Reads the unpadded size, or what remains of the file if less; the pad byte, if
                ' any, is skipped below so reading stays on the next chunk header.
                Block = readChunk(size, 0, fis, dis)

                RaiseEvent working(1)
                ' Each data chunk is taken as one AAC frame and gets its own 7-byte header.
                If mOutFormat = "AAC" Then

                    writeAACHeader(Block, dos)

                Else

                    dos.Write(Block, 0, size)

                End If

                If paddedLength > size Then

                    skipData(paddedLength - size, fis)

                End If


            End If

        Else
            skipData(paddedLength, fis)

        End If
    End Sub


    ''' <summary>
    ''' Inverse of ToFourCC: the low byte becomes the first character, so &amp;H20495641 gives "AVI
    ''' ".
    ''' </summary>
    Private Function FromFourCC(ByVal FourCC As Integer) As String
        ' Convert an int to a string
        Dim charBuf(3) As Char

        charBuf(0) = ChrW(FourCC And &HFF)
        charBuf(1) = ChrW((FourCC >> 8) And &HFF)
        charBuf(2) = ChrW((FourCC >> 16) And &HFF)
        charBuf(3) = ChrW((FourCC >> 24) And &HFF)

        FromFourCC = New String(charBuf)
    End Function

    ''' <summary>
    ''' Seeks forward from the current position; size is not changed although it is ByRef.
    ''' </summary>
    Private Sub skipData(ByRef size As Long, ByVal fis As FileStream)
        fis.Seek(size, SeekOrigin.Current)
    End Sub

    ''' <summary>
    ''' Reads up to length bytes but never past the end of the file, then pads with zero bytes to
    ''' minLength so marshalling has enough data: length 40 with 30 bytes left and minLength 56
    ''' gives 30 read bytes followed by 26 zeros.
    ''' </summary>
    Private Function readChunk(ByVal length As Long, ByVal minLength As Integer, ByVal fis As FileStream, ByVal dis As BinaryReader) As Byte()
        Dim available As Long = Math.Max(0L, fis.Length - fis.Position)
        Dim Block() As Byte = dis.ReadBytes(CInt(Math.Min(length, available)))
        If Block.Length < minLength Then ReDim Preserve Block(minLength - 1)
        Return Block
    End Function

    ''' <summary>
    ''' Returns the top length bits of x by shifting right by 64 - length, e.g.
    ''' &amp;H0123000000000000 with length 16 gives &amp;H123; the subtraction binds before the
    ''' shift.
    ''' </summary>
    Public Shared Function Read(ByVal x As Long, ByVal length As Integer) As Integer
        ' return result as an integer
        Dim res As Integer = CInt(Fix(x >> 64 - length))

        ' remove high bits by shift up then back down
        x = x << length

        Return res

    End Function

    ''' <summary>
    ''' Appends the low length bits of value, up to 32, to the right of x: the mask keeps length low
    ''' bits and x moves left to make room. From 0, writing 12 bits of &amp;HFFF gives &amp;HFFF,
    ''' then 1 bit of 0 gives &amp;H1FFE; higher bits of value are dropped.
    ''' </summary>
    Public Shared Function Write(ByVal x As Long, ByVal length As Integer, ByVal value As Integer) As Long
        ' AND with mask to clamp number to correct length
        Dim mask As Long = &HFFFFFFFFL
        mask = mask >> 32 - length
        x = x << length Or value And mask

        Return x

    End Function
    Private memoryHeader(12) As Byte
    ''' <summary>
    ''' Created by convert and used by ProcessAVIChunk and writeAACHeader during the walk.
    ''' </summary>
    Private dos As BinaryWriter = Nothing
    Dim fos As FileStream = Nothing
    Private HeaderInProgress As Boolean = False

    Private HeaderLeft As Integer = 0
    Private HeaderTransFrame(12) As Byte
    Private counter As Long = 0

    Public FORMATENTRY As String = "AVI"

    ''' <summary>
    ''' Writes one ADTS frame: a 56-bit header built field by field with Write, then the chunk.
    ''' Fields are sync word &amp;HFFF, MPEG-4 id 0, layer 0, protection absent 1 (no CRC), profile,
    ''' sampling index, private bit, channel configuration, four zero flag bits, frame length,
    ''' buffer fullness &amp;H7FF and a zero raw block count; 12+1+2+1+2+4+1+3+1+1+1+1+13+11+2 = 56
    ''' bits.
    ''' </summary>
    Private Sub writeAACHeader(ByVal chunk As Byte(), ByVal inDos As BinaryWriter)

        Dim totalframesize As Integer

        If chunk.Length < 1 Then Return

        totalframesize = chunk.Length

        Dim helper As Long = 0

        helper = Write(helper, 12, &HFFF)

        helper = Write(helper, 1, 0)

        helper = Write(helper, 2, 0)

        helper = Write(helper, 1, 1)

        helper = Write(helper, 2, _aacProfile)

        helper = Write(helper, 4, _sampleRateIndex)

        helper = Write(helper, 1, 0)

        helper = Write(helper, 3, _channelConfig)

        helper = Write(helper, 1, 0)

        helper = Write(helper, 1, 0)

        helper = Write(helper, 1, 0)

        helper = Write(helper, 1, 0)

        ' Frame length counts the 7 header bytes, so a 200-byte chunk gives 207; Write keeps only
        ' 13 bits, so a chunk over 8184 bytes does not fit the field.
        helper = Write(helper, 13, 7 + totalframesize)

        helper = Write(helper, 11, 2047)

        helper = Write(helper, 2, 0)


        ' An IOException while writing is swallowed and the walk goes on with the next chunk;
        ' other exceptions reach convert's handler, which returns False.
        Try


            ' GetBytes gives 8 bytes in machine order; reversing on little-endian puts the most
            ' significant byte first, so byte 0 is the unused top byte and bytes 1 to 7 are the
            ' header.
            Dim headerBytes As Byte() = BitConverter.GetBytes(helper)
            If (BitConverter.IsLittleEndian) Then
                Array.Reverse(headerBytes)
            End If


            inDos.Write(headerBytes, 1, 7)
            inDos.Write(chunk, 0, totalframesize)

        Catch e As IOException
        End Try

    End Sub


End Class
