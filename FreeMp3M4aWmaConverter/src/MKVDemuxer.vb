' Extracts one audio track from a Matroska file into a raw stream, using the MKVDemuxerLib COM
' demuxer for parsing and plain file reads for the sample bytes. isMKVFormat must run first: it
' creates the demuxer object and loads the file's info. scanRaw then queries that object for
' tracks, codec, sample count and each sample's offset and length. AC3 samples are copied
' unchanged, and each AAC sample gets a 7-byte ADTS header from writeAACHeader, built from the
' Shared profile, rate index and channel fields that scanRaw sets. Progress is reported through
' the working event.
Imports System
Imports System.IO
Imports System.Math
Imports System.Windows.Forms
Imports MKVDemuxerLib
Public Class MKVDemuxer

    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = ""
    Public mTotalAudioSamples As Long = 0
    Public audioFormat
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Private CurrentStream As Integer
    Private scanRawboolean As Boolean = False
    Private videoTitle As String
    Private audioTitle As String
    Private inStreamDecodeHeader As Boolean = False
    Public FORMATENTRY As String = "MKV"
    ''' <summary>
    ''' scanRaw uses the instance that isMKVFormat created and loaded, so isMKVFormat must be called
    ''' on the same object first.
    ''' </summary>
    Private WithEvents myMKV As demuxer
    Private _bitReporter As Long = 0
    Private mFirstFrame As Boolean
    Private memoryHeader(12) As Byte
    Private counter As Long = 0
    Private HeaderInProgress As Boolean = False
    Private HeaderLeft As Integer = 0
    Private HeaderTransFrame(12) As Byte
    ''' <summary>
    ''' Set by scanRaw for the selected track and read by writeAACHeader for every frame. Because
    ''' they are Shared, all instances have the same values.
    ''' </summary>
    Private Shared _aacProfile As Integer
    Private Shared _sampleRateIndex As Integer
    Private Shared _channelConfig As Integer

    Public Event working(ByVal done As Integer)


    Private Structure Lang
        Dim AudioFormat As Integer
        Dim TrackNumber As Integer
    End Structure
    Private Langs() As Lang

    Public Overloads Function isMKVFormat(ByVal input As String) As Boolean
        ' A new demuxer is created on every call. isMKV reports through its ByRef argument, and
        ' only the value 1 counts as Matroska.
        myMKV = CreateObject("MKVDemuxerLib.demuxer")
        Dim retVal As Integer
        myMKV.isMKV(input, retVal)

        If retVal = 1 Then
            Dim nTracks As Integer
            ' readInfo loads the track list. Any track count above zero sets HASAudio and returns
            ' True.
            myMKV.readInfo(input)
            myMKV.getTrackCount(nTracks)
            If nTracks > 0 Then
                HASAudio = True
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If
    End Function

    Public Overloads Function scanRaw(ByVal input As String, ByVal output As String) As Boolean
        Dim nTracks As Integer
        myMKV.getTrackCount(nTracks)

        ' With more than one track, the user picks one in a modal dialog. A track without a title
        ' is listed by codec, rate and channels, for example "A_AAC (48000, 2 Channels)".
        ' AppConfig.SelectedTrack is read after the dialog closes.
        If nTracks > 1 Then

            For i As Integer = 0 To nTracks - 1
                Dim strAudioCodecID As String
                Dim trackNumber As Integer
                Dim nChannels As Integer
                Dim nSampleRate As Integer
                Dim title As String

                myMKV.setSelectedTrack(i)
                myMKV.getInfoTrack(nChannels, nSampleRate, trackNumber, strAudioCodecID, title)
                If title = "" Then
                    My.Forms.TrackSelectForm.TrackComboBox.Items.Add(strAudioCodecID & " (" & nSampleRate.ToString & ", " & nChannels.ToString & " Channels)")
                Else
                    My.Forms.TrackSelectForm.TrackComboBox.Items.Add(title)
                End If
            Next


            My.Forms.TrackSelectForm.TrackComboBox.SelectedIndex = 0
            My.Forms.TrackSelectForm.ShowDialog()

            myMKV.setSelectedTrack(AppConfig.SelectedTrack)
        Else
            myMKV.setSelectedTrack(0)
            Dim nChannels As Integer
            Dim nSampleRate As Integer
            Dim strAudioCodecID As String
            Dim trackNumber As Integer
            Dim title As String
            myMKV.getInfoTrack(nChannels, nSampleRate, trackNumber, strAudioCodecID, title)
            AppConfig.SelectedTrack = 0
        End If

        ' Both branches end here, so the chosen track's info is read again into the ...1
        ' variables. Samples are then loaded by that track's number, not by its list index.
        myMKV.setSelectedTrack(AppConfig.SelectedTrack)
        Dim nChannels1 As Integer
        Dim nSampleRate1 As Integer
        Dim strAudioCodecID1 As String
        Dim trackNumber1 As Integer
        Dim title1 As String
        myMKV.getInfoTrack(nChannels1, nSampleRate1, trackNumber1, strAudioCodecID1, title1)
        myMKV.readSamplesFromTrack(trackNumber1)

        Dim outputFormat As String = ""
        ' Exact IDs are tested before the prefix tests, so any ID starting with A_AAC maps to AAC.
        ' MP3 IDs are mapped too, but only AC3 and AAC pass the check below; every other codec
        ' returns False before any file is opened.
        If strAudioCodecID1 = "A_AC3" Then
            outputFormat = "AC3"
        ElseIf strAudioCodecID1 = "A_MP3" Then
            outputFormat = "MP3"
        ElseIf strAudioCodecID1 = "A_MPEG/L3" Then
            outputFormat = "MP3"
        ElseIf strAudioCodecID1 = "A_MPEG/L2" Then
            outputFormat = "MP3"
        ElseIf Left(strAudioCodecID1, 5) = "A_AAC" Then
            outputFormat = "AAC"
        ElseIf Left(strAudioCodecID1, 5) = "A_AC3" Then
            outputFormat = "AC3"
        ElseIf Left(strAudioCodecID1, 3) = "AC3" Then
            outputFormat = "AC3"
        ElseIf Left(strAudioCodecID1, 3) = "MP3" Then
            outputFormat = "MP3"
        ElseIf Left(strAudioCodecID1, 10) = "MPEG-4 AAC" Then
            outputFormat = "AAC"
        ElseIf Left(strAudioCodecID1, 10) = "MPEG-2 AAC" Then
            outputFormat = "AAC"
        End If


        If Not outputFormat = "AC3" And Not outputFormat = "AAC" Then
            Return False
        End If
        ' In ADTS terms, profile field 1 means AAC LC. The channel count is used directly as the
        ' 3-bit channel configuration.
        _aacProfile = 1
        _sampleRateIndex = aviDemuxer.getIndexFromSampleRate(nSampleRate1)
        _channelConfig = nChannels1


        Dim duration As Long
        Dim sampleCount As Long

        myMKV.getDuration(duration)
        myMKV.getSampleCount(sampleCount)

        Dim myFile1 As FileStream = Nothing, myFile2 As FileStream = Nothing
        Dim myBinaryReader As BinaryReader
        Dim myBinaryWriter As BinaryWriter


        myFile1 = New FileStream(input, FileMode.Open, FileAccess.Read)
        myBinaryReader = New BinaryReader(myFile1)

        myFile2 = New FileStream(output, FileMode.Create)
        myBinaryWriter = New BinaryWriter(myFile2)
        Dim sampleTime, sampleDuration, len, samplePosition As Long
        Dim cluster() As Byte

        mFirstFrame = 1
        ' An I/O error, such as a full disk that shows when the output is closed, ends the
        ' extraction with False; the files are closed whatever happens.
        Try
            ' If sampleCount is 0, nothing is written and True is still returned. A cancel request
            ' likewise leaves a partial file and returns True.
            For j As Integer = 0 To sampleCount - 1
                If AppConfig.CancelRequested Then Exit For
                RaiseEvent working(SkinModule.Percent(j, sampleCount - 1))
                myMKV.getSampleInfo(j, sampleTime, sampleDuration, len, samplePosition)


                ' getSampleInfo gives the sample's absolute file offset.
                myFile1.Seek(samplePosition, SeekOrigin.Begin)
                cluster = myBinaryReader.ReadBytes(CInt(len))

                If outputFormat = "AAC" Then
                    writeAACHeader(cluster, myBinaryWriter)
                Else
                    myBinaryWriter.Write(cluster, 0, len)
                End If

            Next
            myBinaryWriter.Close()
            myFile2.Close()
        Catch e As IOException
            Return False
        Finally
            myFile2.Close()
            myBinaryReader.Close()
            myFile1.Close()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the high length bits of x. The subtraction binds tighter than &gt;&gt;, so length 4
    ''' shifts right by 60.
    ''' </summary>
    Public Shared Function Read(ByVal x As Long, ByVal length As Integer) As Integer
        Dim value As Integer

        value = Fix(x >> 64 - length)
        x = x << length

        Return value
    End Function

    ''' <summary>
    ''' Appends the low length bits of value below the bits already in x. The mask is 32 one-bits
    ''' shifted right by 32 - length; for length 13 that is &amp;H1FFF, so a wider value keeps only
    ''' its low 13 bits. Or binds looser than &lt;&lt;, so x is shifted first.
    ''' </summary>
    Public Shared Function Write(ByVal x As Long, ByVal length As Integer, ByVal value As Integer) As Long
        Dim m As Long = 4294967295L
        m = m >> 32 - length
        x = x << length Or ((value And m))
        Return x
    End Function



    ''' <summary>
    ''' An empty chunk writes nothing, not even a header.
    ''' </summary>
    Private Sub writeAACHeader(ByVal chunk() As Byte, ByVal inDos As BinaryWriter)
        If chunk.Length < 1 Then
            Exit Sub
        End If
        Dim header As Long
        Dim read As Integer = chunk.Length

        ' 56 bits are packed in all, so the header ends up in the low seven bytes of the Long.
        ' Every frame gets the track's profile, rate and channels; only the frame length varies.
        header = 0
        'adts_fixed_header info
        header = Write(header, 12, &HFFF)
        ' After the 12-bit sync word come MPEG-4 ID 0, layer 0 and protection_absent 1 (no CRC,
        ' which keeps the header at 7 bytes). Then come the 2-bit profile, 4-bit rate index, a
        ' private bit and the 3-bit channel configuration.
        header = Write(header, 1, 0)
        header = Write(header, 2, 0)
        header = Write(header, 1, 1)
        header = Write(header, 2, _aacProfile)
        header = Write(header, 4, _sampleRateIndex)
        header = Write(header, 1, 0)
        header = Write(header, 3, _channelConfig)
        'adts_variable_header info
        header = Write(header, 1, 0)
        header = Write(header, 1, 0)
        header = Write(header, 1, 0)
        header = Write(header, 1, 0)
        ' The frame length includes the header, so a 300-byte payload gives 307. Buffer fullness
        ' &H7FF marks a variable bit rate, and the final 2 zero bits mean one raw data block.
        header = Write(header, 13, 7 + read)
        header = Write(header, 11, &H7FF)
        header = Write(header, 2, 0)
        'raw_data_block info

        Try
            ' On little-endian hosts the bytes are reversed so they come out most significant
            ' first. Index 0 then holds the unused top byte, which the write below skips. An
            ' IOException from either write is caught and ignored.
            Dim buff() As Byte = BitConverter.GetBytes(header)
            If BitConverter.IsLittleEndian Then
                Array.Reverse(buff)
            End If

            inDos.Write(buff, 1, 7)
            inDos.Write(chunk, 0, read)
        Catch e As IOException
        End Try

    End Sub


End Class
