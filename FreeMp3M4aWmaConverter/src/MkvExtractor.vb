' Writes one track of a file that the MKVDemuxerLib demuxer accepts as MKV to a new file, either
' copying each sample as it is or putting a 7-byte ADTS header before it. OpenFile must run first,
' because it creates the demuxer that ExtractToFile then asks for tracks, codec, sample positions
' and sizes. When there are several tracks, a dialog lists them and the choice is read back from
' AppConfig.SelectedTrack. The rate index and channel count pass from ExtractToFile to
' WriteAdtsFrame through shared fields, and Progress reports a percent for each sample.
Imports System.IO

Public NotInheritable Class MkvExtractor

    Public IsLoaded As Boolean
    Public HasTracks As Boolean
    Public Title As String = String.Empty
    Public Offset As Long = 0
    Public Tag As Object
    Public PendingIndex As Long = -29
    Public UnsetTimestamp As Long = -9999
    Public BaseTime As Long = 0
    Public TrackIndex As Long = -1
    Private _trackCount As Integer
    Private _isOpen As Boolean = False
    Private _sourceFile As String
    Private _targetFile As String
    Private _isBusy As Boolean = False
    Public DefaultLabel As String = LookupStrings.LookupString(-279415132)
    ''' <summary>
    ''' OpenFile creates a new demuxer on each call, and ExtractToFile uses it without checking, so
    ''' OpenFile has to run first on the same instance.
    ''' </summary>
    Private WithEvents myMKV As MKVDemuxerLib.demuxer
    Private _readPosition As Long = 0
    Private _isExtracting As Boolean
    Private _headerBuffer As Byte() = New Byte(12) {}
    Private _bytesWritten As Long = 0
    Private _headerReady As Boolean = False
    Private _headerLength As Integer = 0
    Private _frameHeader As Byte() = New Byte(12) {}
    ''' <summary>
    ''' Shared by every instance, so they hold the values of the most recent ExtractToFile call,
    ''' which WriteAdtsFrame then packs into each header.
    ''' </summary>
    Private Shared _sampleRateIndex As Integer
    Private Shared _channelConfig As Integer
    Private Shared _profile As Integer
    Public Event Progress As ProgressHandler
    Private _trackOffsets As TrackOffset()

    ''' <summary>
    ''' isMKV reports through its ByRef flag, where 1 means MKV; only then is the header read and
    ''' the track count queried. The result is True only with at least one track, and HasTracks is
    ''' set on that path alone and never cleared here.
    ''' </summary>
    Public Function OpenFile(ByVal fileName As String) As Boolean
        myMKV = New MKVDemuxerLib.demuxer
        Dim isMkv As Integer
        myMKV.isMKV(fileName, isMkv)
        Dim trackCount As Integer
        If isMkv = 1 Then
            myMKV.readInfo(fileName)
            myMKV.getTrackCount(trackCount)
            If trackCount > 0 Then
                HasTracks = True
                Return True
            End If
            Return False
        End If
        Return False
    End Function

    Public Function ExtractToFile(ByVal sourceFile As String, ByVal outputFile As String) As Boolean
        Dim reader As BinaryReader
        Dim writer As BinaryWriter
        Dim duration, sampleCount As Long
        Dim inStream, outStream As FileStream
        Dim outputFormat As String
        Dim index, channels As Integer
        Dim codecId As String
        Dim sampleRate, trackNumber As Integer
        Dim trackName As String
        Dim trackCount As Integer
        myMKV.getTrackCount(trackCount)
        Dim sampleDuration, sampleTime, sampleSize, samplePosition As Long
        Dim sampleData As Byte()

        ' With two or more tracks, each track adds a list entry: its name, or, when it has none, a
        ' label joined from codec id, sample rate and channels. The modal dialog then runs. A
        ' count of zero or one takes index 0.
        If trackCount > 1 Then
            For index = 0 To trackCount - 1
                myMKV.setSelectedTrack(index)
                myMKV.getInfoTrack(channels, sampleRate, trackNumber, codecId, trackName)
                If trackName = String.Empty Then
                    My.Forms.TrackSelectForm.TrackComboBox.Items.Add(codecId & LookupStrings.LookupString(-279415122) & sampleRate.ToString() & LookupStrings.LookupString(-279415113) & channels.ToString() & LookupStrings.LookupString(-279415112))
                Else
                    My.Forms.TrackSelectForm.TrackComboBox.Items.Add(trackName)
                End If
            Next
            My.Forms.TrackSelectForm.TrackComboBox.SelectedIndex = 0
            My.Forms.TrackSelectForm.ShowDialog()
            myMKV.setSelectedTrack(AppConfig.SelectedTrack)
        Else
            myMKV.setSelectedTrack(0)
            myMKV.getInfoTrack(channels, sampleRate, trackNumber, codecId, trackName)
            AppConfig.SelectedTrack = 0
        End If

        ' Selecting and reading the info again makes codecId, sampleRate, channels and trackNumber
        ' belong to the chosen track on both paths; readSamplesFromTrack takes the track number,
        ' not the list index.
        myMKV.setSelectedTrack(AppConfig.SelectedTrack)
        myMKV.getInfoTrack(channels, sampleRate, trackNumber, codecId, trackName)
        myMKV.readSamplesFromTrack(trackNumber)

        ' Exact codec-id matches are tried before the 5-, 3- and 10-character prefix matches, and
        ' the first hit wins; with no hit, outputFormat stays empty.
        outputFormat = String.Empty
        If codecId = LookupStrings.LookupString(-279415095) Then
            outputFormat = LookupStrings.LookupString(-279415718)
        ElseIf codecId = LookupStrings.LookupString(-279415075) Then
            outputFormat = LookupStrings.LookupString(-279415700)
        ElseIf codecId = LookupStrings.LookupString(-279415071) Then
            outputFormat = LookupStrings.LookupString(-279415700)
        ElseIf codecId = LookupStrings.LookupString(-279415055) Then
            outputFormat = LookupStrings.LookupString(-279415700)
        ElseIf Left(codecId, 5) = LookupStrings.LookupString(-279415295) Then
            outputFormat = LookupStrings.LookupString(-279415728)
        ElseIf Left(codecId, 5) = LookupStrings.LookupString(-279415095) Then
            outputFormat = LookupStrings.LookupString(-279415718)
        ElseIf Left(codecId, 3) = LookupStrings.LookupString(-279415718) Then
            outputFormat = LookupStrings.LookupString(-279415718)
        ElseIf Left(codecId, 3) = LookupStrings.LookupString(-279415700) Then
            outputFormat = LookupStrings.LookupString(-279415700)
        ElseIf Left(codecId, 10) = LookupStrings.LookupString(-279415275) Then
            outputFormat = LookupStrings.LookupString(-279415728)
        ElseIf Left(codecId, 10) = LookupStrings.LookupString(-279415258) Then
            outputFormat = LookupStrings.LookupString(-279415728)
        End If

        ' Only two of the three possible formats go on, and an empty format returns False before
        ' any file is opened.
        If Not (outputFormat = LookupStrings.LookupString(-279415718)) And Not (outputFormat = LookupStrings.LookupString(-279415728)) Then
            Return False
        End If

        ' Kept for WriteAdtsFrame, which puts the index into the 4-bit sampling field and the
        ' channel count into the 3-bit field of every header.
        _sampleRateIndex = aviDemuxer.getIndexFromSampleRate(sampleRate)
        _channelConfig = channels

        myMKV.getDuration(duration)
        myMKV.getSampleCount(sampleCount)

        ' Both files are opened outside the Try, so an error while opening reaches the caller as
        ' an exception; an existing output file is truncated.
        inStream = New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
        reader = New BinaryReader(inStream)
        outStream = New FileStream(outputFile, FileMode.Create)
        writer = New BinaryWriter(outStream)
        _isExtracting = True

        ' With zero samples the loop never runs and an empty output file is left. CInt throws
        ' OverflowException if the count exceeds Int32.MaxValue. An I/O error, such as a full disk
        ' that shows when the output is closed, returns False; the files are closed whatever
        ' happens.
        Try
            For index = 0 To CInt(sampleCount - 1)
                ' A cancel stops before the next sample, keeps what was already written and still
                ' returns True.
                If AppConfig.CancelRequested Then
                    Exit For
                End If
                RaiseEvent Progress(CInt(SkinModule.Percent(index, sampleCount - 1)))
                ' The demuxer gives each sample's byte position and size in the source, so the
                ' stream seeks and reads once per sample rather than reading in order.
                myMKV.getSampleInfo(index, sampleTime, sampleDuration, sampleSize, samplePosition)
                inStream.Seek(samplePosition, SeekOrigin.Begin)
                sampleData = reader.ReadBytes(CInt(sampleSize))
                If outputFormat = LookupStrings.LookupString(-279415728) Then
                    Me.WriteAdtsFrame(sampleData, writer)
                Else
                    writer.Write(sampleData, 0, CInt(sampleSize))
                End If
            Next

            writer.Close()
            outStream.Close()
        Catch ex As IOException
            Return False
        Finally
            outStream.Close()
            reader.Close()
            inStream.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the top bits bits of value, moved down to the low end; for example, bits 12 yields
    ''' value &gt;&gt; 52.
    ''' </summary>
    Public Shared Function TakeTopBits(ByVal value As Long, ByVal bits As Integer) As Integer
        Dim result As Integer = CInt(Fix(value >> (64 - bits)))
        value <<= bits
        Return result
    End Function

    ''' <summary>
    ''' The mask keeps the low bits bits of data (bits 4 turns 4294967295 &gt;&gt; 28 into 15), and
    ''' value shifts left to make room, so each call appends a field after the ones already packed.
    ''' </summary>
    Public Shared Function PackBits(ByVal value As Long, ByVal bits As Integer, ByVal data As Integer) As Long
        Dim mask As Long = 4294967295L
        mask >>= 32 - bits
        value = (value << bits) Or (data And mask)
        Return value
    End Function

    Private Sub WriteAdtsFrame(ByVal frame As Byte(), ByVal writer As BinaryWriter)
        If frame.Length < 1 Then
            Exit Sub
        End If
        Dim header As Long
        Dim frameLength As Integer = frame.Length
        header = 0
        ' Fields in order are syncword 0xFFF, MPEG-4 id, layer 0, no CRC, profile 1 (AAC LC), the
        ' track's sampling index, private bit, the track's channel configuration and four flag bits.
        header = PackBits(header, 12, 4095)
        header = PackBits(header, 1, 0)
        header = PackBits(header, 2, 0)
        header = PackBits(header, 1, 1)
        header = PackBits(header, 2, 1)
        header = PackBits(header, 4, _sampleRateIndex)
        header = PackBits(header, 1, 0)
        header = PackBits(header, 3, _channelConfig)
        header = PackBits(header, 1, 0)
        header = PackBits(header, 1, 0)
        header = PackBits(header, 1, 0)
        header = PackBits(header, 1, 0)
        ' The 13-bit length counts the 7 header bytes, so a 300-byte frame stores 307. 2047 is the
        ' ADTS buffer-fullness value for variable rate, and the final 0 means one raw data block.
        header = PackBits(header, 13, 7 + frameLength)
        header = PackBits(header, 11, 2047)
        header = PackBits(header, 2, 0)
        Try
            ' The fields add up to 56 bits, so the top byte of the Long stays zero. After the
            ' bytes are put in big-endian order, that zero byte is at index 0, so writing from
            ' index 1 sends exactly the 7 header bytes. An IOException from either write is
            ' swallowed.
            Dim headerBytes As Byte() = BitConverter.GetBytes(header)
            If BitConverter.IsLittleEndian Then
                Array.Reverse(headerBytes)
            End If
            writer.Write(headerBytes, 1, 7)
            writer.Write(frame, 0, frameLength)
        Catch ex As IOException
        End Try
    End Sub

    Public Delegate Sub ProgressHandler(ByVal percent As Integer)

    Private Structure TrackOffset
        Public Start As Integer
        Public Length As Integer
    End Structure

End Class
