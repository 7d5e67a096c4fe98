' Turns the sound track of an MP4 file into a raw ADTS stream by parsing the box structure
' directly. The steps run in a fixed order, and each reads shared fields that the one before it
' set: IsMp4File records where moov lies, FindSoundTrack finds the sound trak with its rate index
' and channels, ReadTrackTables loads that trak's stsc, stco and stsz tables, and ExtractAacFile
' reads the samples chunk by chunk, writing each behind a 7-byte ADTS header. ResetAndExtract
' clears those fields first, because every instance shares them.
Imports System.IO

Public NotInheritable Class Mp4AacExtractor

    ''' <summary>
    ''' Filled by ReadTrackTables: the byte size of each sample, the file offset of each chunk, and
    ''' the stsc pairs of first chunk number (counted from 1) and samples per chunk. Each array has
    ''' at least one slot more than its table.
    ''' </summary>
    Friend Shared SampleSizes As Integer()
    Friend Shared ChunkOffsets As Integer()
    Friend Shared ChunkIds As Integer()
    Friend Shared ChunkSampleCounts As Integer()
    Public Event ExtractProgress As ExtractProgressHandler
    ''' <summary>
    ''' Box types are compared as the 4-byte type word read big-endian into an Int32; for example,
    ''' FreeAtom is the ASCII bytes free, 0x66726565.
    ''' </summary>
    Private Shared FreeAtom As Integer = 1718773093
    Private Shared JunkAtom As Integer = 1786080875
    Private Shared MdatAtom As Integer = 1835295092
    Private Shared MoovAtom As Integer = 1836019574
    Private Shared PnotAtom As Integer = 1886285684
    Private Shared SkipAtom As Integer = 1936419184
    Private Shared WideAtom As Integer = 2003395685
    Private Shared PictAtom As Integer = 1885954932
    Private Shared FtypAtom As Integer = 1718909296
    Private Shared CmovAtom As Integer = 1668116342
    Private Shared StcoAtom As Integer = 1937007471
    Private Shared StszAtom As Integer = 1937011578
    Private Shared Co64Atom As Integer = 1129264692
    Private Shared TrakAtom As Integer = 1953653099
    Private Shared MdiaAtom As Integer = 1835297121
    Private Shared MinfAtom As Integer = 1835626086
    Private Shared StblAtom As Integer = 1937007212
    Private Shared StscAtom As Integer = 1937011555
    ''' <summary>
    ''' The size word plus the type word. Box sizes and offsets in this class include it.
    ''' </summary>
    Private Shared AtomHeaderSize As Integer = 8
    ''' <summary>
    ''' File positions and sizes, in bytes from the start of the file, recorded by IsMp4File for
    ''' moov and mdat and by FindSoundTrack for the sound trak.
    ''' </summary>
    Friend Shared _hasMoov As Boolean = False
    Friend Shared MdatOffset As Integer = 0
    Friend Shared MdatSize As Integer = 0
    Friend Shared MoovOffset As Integer = 0
    Friend Shared MoovSize As Integer = 0
    Friend Shared SoundOffset As Integer = 0
    Friend Shared SoundSize As Integer = 0
    Friend Shared SampleCount As Integer = 0
    Friend Shared _lastIndex As Integer = 0
    ''' <summary>
    ''' Set by FindSoundTrack and read by WriteAdtsFrame for every header.
    ''' </summary>
    Private Shared _sampleRateIndex As Integer
    Private Shared _channelConfig As Integer

    ''' <summary>
    ''' Clears the shared state so that positions, counts and tables from a previous file don't
    ''' carry into this run; the one-slot arrays keep the tables from being Nothing. Returns 0 on
    ''' success and -1 on any failure.
    ''' </summary>
    Public Function ResetAndExtract(ByVal sourceFile As String, ByVal outputFile As String) As Integer
        _hasMoov = False
        MdatOffset = 0
        MdatSize = 0
        MoovOffset = 0
        MoovSize = 0
        SoundOffset = 0
        SoundSize = 0
        SampleCount = 0
        _lastIndex = 0
        ReDim SampleSizes(0)
        ReDim ChunkOffsets(0)
        ReDim ChunkIds(0)
        ReDim ChunkSampleCounts(0)
        Return Me.ExtractAacFile(sourceFile, outputFile)
    End Function

    Public Function IsMp4File(ByVal fileName As String) As Boolean
        Dim buffer As Byte()
        Dim reader As BinaryReader
        Dim stream As FileStream = Nothing
        reader = Nothing
        Dim found As Boolean
        Dim position As Integer = 0
        found = False
        Try
            stream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New BinaryReader(stream)
            position = 0
            ' Walks the top-level boxes only. Each header is a big-endian size and type, and the
            ' body is skipped by seeking. A truncated header makes ToInt32 throw, and the catch
            ' turns that into False.
            While stream.Position < stream.Length
                buffer = reader.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(buffer)
                End If
                Dim atomType As Integer
                Dim atomSize As Integer = BitConverter.ToInt32(buffer, 0)
                buffer = reader.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(buffer)
                End If
                atomType = BitConverter.ToInt32(buffer, 0)
                position += AtomHeaderSize
                ' Any type outside this list stops the walk with False, even if ftyp was already
                ' seen.
                If atomType <> FreeAtom AndAlso atomType <> JunkAtom AndAlso atomType <> MdatAtom AndAlso atomType <> MoovAtom AndAlso atomType <> PnotAtom AndAlso atomType <> SkipAtom AndAlso atomType <> WideAtom AndAlso atomType <> PictAtom AndAlso atomType <> StszAtom AndAlso atomType <> StcoAtom AndAlso atomType <> FtypAtom Then
                    reader.Close()
                    stream.Close()
                    Return False
                End If
                ' An ftyp or moov box seen before the walk ends makes the result True. For mdat
                ' and moov, the start is position minus the header just counted.
                If atomType = FtypAtom Then
                    found = True
                End If
                If atomType = MdatAtom Then
                    MdatOffset = position - AtomHeaderSize
                    MdatSize = atomSize
                End If
                If atomType = MoovAtom Then
                    found = True
                    MoovOffset = position - AtomHeaderSize
                    MoovSize = atomSize
                    _hasMoov = True
                End If
                ' A size below 8, such as 0 for a box that runs to the end of the file or 1 for a
                ' 64-bit size, ends the walk and keeps what was found so far.
                If atomSize - AtomHeaderSize < 0 Then
                    Exit While
                End If
                ' Example: an ftyp of size 24 at offset 0 leaves position at 8 after its header
                ' and then at 24, and the seek of 16 lands on the next header.
                position += atomSize - AtomHeaderSize
                stream.Seek(atomSize - AtomHeaderSize, SeekOrigin.Current)
            End While
            reader.Close()
            stream.Close()
        Catch ex As Exception
            If reader IsNot Nothing Then reader.Close()
            If stream IsNot Nothing Then stream.Close()
            Return False
        End Try
        Return found
    End Function

    ''' <summary>
    ''' Scans the children of moov for the sound trak and stores its offset and size, and the rate
    ''' index and channels of its mp4a entry. Needs MoovOffset and MoovSize from IsMp4File.
    ''' </summary>
    Public Shared Function FindSoundTrack(ByVal fileName As String) As Boolean
        Dim buffer As Byte()
        Dim reader As BinaryReader
        Dim stream As FileStream = Nothing
        reader = Nothing
        Dim bytesRead As Integer = 0
        Try
            stream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New BinaryReader(stream)
            bytesRead = 0
            ' Seeks to moov and then past its own header. offset counts bytes from the start of
            ' moov, so the loop ends when it reaches MoovSize.
            stream.Seek(MoovOffset, SeekOrigin.Begin)
            Dim offset As Integer = 0
            offset += AtomHeaderSize
            stream.Seek(AtomHeaderSize, SeekOrigin.Current)
            Dim atomType, atomSize As Integer
            While offset < MoovSize
                buffer = reader.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(buffer)
                End If
                atomSize = BitConverter.ToInt32(buffer, 0)
                buffer = reader.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(buffer)
                End If
                atomType = BitConverter.ToInt32(buffer, 0)
                ' A size smaller than a header, or a body longer than the bytes left in the file,
                ' throws, and the catch returns False.
                If atomSize < AtomHeaderSize OrElse atomSize - AtomHeaderSize > stream.Length - stream.Position Then
                    Throw New InvalidDataException()
                End If
                If atomType = TrakAtom Then
                    ' Reads the whole trak body. The first trak whose hdlr box names the handler
                    ' type soun, after its version/flags and pre_defined words, is taken. Its mp4a
                    ' entry holds the rate's integer part at 28; the channels come from esds.
                    Dim trackData As Byte() = reader.ReadBytes(atomSize - AtomHeaderSize)
                    ' ASCII decoding turns each byte into exactly one character, so string indices
                    ' match byte offsets in trackData.
                    Dim text As String = System.Text.Encoding.ASCII.GetString(trackData)
                    Dim handler As Integer = text.IndexOf("hdlr")
                    ' Mid counts from 1, so handler + 13 there is the 0-based index handler + 12,
                    ' which is twelve bytes past the start of the hdlr type word.
                    If handler >= 0 AndAlso Mid(text, handler + 13, 4) = "soun" Then
                        Dim mp4a As Integer = text.IndexOf("mp4a")
                        _channelConfig = mp4Demuxer.getChannelsFromEsds(trackData)
                        ' BytesToInt joins the two bytes big-endian into the rate in whole hertz
                        ' before it is turned into an index.
                        _sampleRateIndex = aviDemuxer.getIndexFromSampleRate(BytesToInt({trackData(mp4a + 28), trackData(mp4a + 29)}))
                        ' offset has not yet moved past this trak, so it equals the trak's
                        ' distance from the start of moov; SoundSize includes the trak header.
                        SoundOffset = MoovOffset + offset
                        SoundSize = atomSize
                        reader.Close()
                        Return True
                    End If
                Else
                    stream.Seek(atomSize - AtomHeaderSize, SeekOrigin.Current)
                End If
                ' ReadBytes has already consumed a trak that is not sound, so adding its size
                ' keeps offset and the stream in step without a seek.
                offset += atomSize
            End While
            reader.Close()
            stream.Close()
        Catch ex As Exception
            If reader IsNot Nothing Then reader.Close()
            If stream IsNot Nothing Then stream.Close()
            Return False
        End Try
        Return False
    End Function

    Public Shared Function ReadTrackTables(ByVal fileName As String) As Boolean
        Dim buffer As Byte()
        Dim reader As BinaryReader
        Dim stream As FileStream = Nothing
        reader = Nothing
        Dim position As Integer = 0
        Dim hasChunkOffsets As Boolean = False
        Dim hasSampleSizes As Boolean = False
        Dim atomType, atomSize, versionFlags, entryCount, stscRead, entryIndex, chunkIndex, stcoRead, sampleIndex As Integer
        Try
            stream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New BinaryReader(stream)
            position = AtomHeaderSize
            ' Starts just past the trak header, at its first child; position counts that header,
            ' as SoundSize does.
            stream.Seek(SoundOffset + AtomHeaderSize, SeekOrigin.Begin)
            ' Of the container boxes, only mdia, minf and stbl are entered: only their header is
            ' counted, not their body, so the next pass reads their first child. Every other box
            ' is skipped whole, so position counts each trak byte walked so far.
            While position < SoundSize
                buffer = reader.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(buffer)
                End If
                atomSize = BitConverter.ToInt32(buffer, 0)
                buffer = reader.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(buffer)
                End If
                atomType = BitConverter.ToInt32(buffer, 0)
                If atomType = MdiaAtom Then
                    position += AtomHeaderSize
                ElseIf atomType = MinfAtom Then
                    position += AtomHeaderSize
                ElseIf atomType = StblAtom Then
                    position += AtomHeaderSize
                ElseIf atomType = StscAtom Then
                    ' Each stsc entry has three words: the first chunk number, the samples per
                    ' chunk, and a sample description index that is read and dropped. VB array
                    ' bounds are inclusive, so the arrays get entryCount + 1 slots, leaving one
                    ' zero slot after the table.
                    stscRead = 0
                    position += AtomHeaderSize
                    stscRead += AtomHeaderSize
                    buffer = reader.ReadBytes(4)
                    If BitConverter.IsLittleEndian Then
                        Array.Reverse(buffer)
                    End If
                    versionFlags = BitConverter.ToInt32(buffer, 0)
                    buffer = reader.ReadBytes(4)
                    If BitConverter.IsLittleEndian Then
                        Array.Reverse(buffer)
                    End If
                    entryCount = BitConverter.ToInt32(buffer, 0)
                    position += AtomHeaderSize
                    ' Checked before allocating, so a count from the file can't size the arrays
                    ' beyond the bytes that remain.
                    If entryCount < 0 OrElse CLng(entryCount) * 12 > stream.Length - stream.Position Then
                        Throw New InvalidDataException()
                    End If
                    ChunkIds = New Integer(entryCount) {}
                    ChunkSampleCounts = New Integer(entryCount) {}
                    For entryIndex = 0 To entryCount - 1
                        buffer = reader.ReadBytes(4)
                        If BitConverter.IsLittleEndian Then
                            Array.Reverse(buffer)
                        End If
                        ChunkIds(entryIndex) = BitConverter.ToInt32(buffer, 0)
                        buffer = reader.ReadBytes(4)
                        If BitConverter.IsLittleEndian Then
                            Array.Reverse(buffer)
                        End If
                        ChunkSampleCounts(entryIndex) = BitConverter.ToInt32(buffer, 0)
                        buffer = reader.ReadBytes(4)
                        position += 12
                        stscRead += 12
                    Next
                ElseIf atomType = StcoAtom Then
                    stcoRead = 0
                    position += AtomHeaderSize
                    ' The version/flags word and the entry count are read and dropped; the number
                    ' of offsets comes from the box size instead.
                    buffer = reader.ReadBytes(4)
                    buffer = reader.ReadBytes(4)
                    position += AtomHeaderSize
                    stcoRead += AtomHeaderSize * 2
                    ' stcoRead now covers the 16 bytes before the first offset, and the remaining
                    ' bytes must exist in the file. The table keeps two zero slots past the offsets,
                    ' as ExtractAacFile stops two short of its upper bound, at the last chunk.
                    If atomSize < stcoRead OrElse atomSize - stcoRead > stream.Length - stream.Position Then
                        Throw New InvalidDataException()
                    End If
                    ' Example: a box of size 28 holds three offsets, so (28 - 16) \ 4 + 1 = 4 is
                    ' the upper bound; five slots are made and the last two stay zero.
                    ChunkOffsets = New Integer((atomSize - stcoRead) \ 4 + 1) {}
                    chunkIndex = 0
                    While stcoRead < atomSize
                        buffer = reader.ReadBytes(4)
                        If BitConverter.IsLittleEndian Then
                            Array.Reverse(buffer)
                        End If
                        ChunkOffsets(chunkIndex) = BitConverter.ToInt32(buffer, 0)
                        position += 4
                        stcoRead += 4
                        chunkIndex += 1
                    End While
                    hasChunkOffsets = True
                ElseIf atomType = StszAtom Then
                    position += AtomHeaderSize
                    ' The version/flags word and the constant-size word are dropped. The third
                    ' word is the sample count, and each word after it is one sample's size.
                    buffer = reader.ReadBytes(4)
                    buffer = reader.ReadBytes(4)
                    position += AtomHeaderSize
                    buffer = reader.ReadBytes(4)
                    If BitConverter.IsLittleEndian Then
                        Array.Reverse(buffer)
                    End If
                    SampleCount = BitConverter.ToInt32(buffer, 0)
                    If SampleCount < 0 OrElse CLng(SampleCount) * 4 > stream.Length - stream.Position Then
                        Throw New InvalidDataException()
                    End If
                    ' The check above limits the count to the bytes left in the file; as with
                    ' stsc, the array has one slot more than the count.
                    SampleSizes = New Integer(SampleCount) {}
                    sampleIndex = 0
                    position += 4
                    While sampleIndex < SampleCount
                        buffer = reader.ReadBytes(4)
                        If BitConverter.IsLittleEndian Then
                            Array.Reverse(buffer)
                        End If
                        SampleSizes(sampleIndex) = BitConverter.ToInt32(buffer, 0)
                        position += 4
                        sampleIndex += 1
                    End While
                    hasSampleSizes = True
                Else
                    ' Any other child smaller than a header throws, because skipping it would move
                    ' the walk backward or not at all.
                    If atomSize < AtomHeaderSize Then
                        Throw New InvalidDataException()
                    End If
                    stream.Seek(atomSize - AtomHeaderSize, SeekOrigin.Current)
                    position += atomSize
                End If
            End While
            reader.Close()
            stream.Close()
            ' True needs both stco and stsz; stsc is not required.
            If hasSampleSizes And hasChunkOffsets Then
                Return True
            End If
        Catch ex As Exception
            If reader IsNot Nothing Then reader.Close()
            If stream IsNot Nothing Then stream.Close()
            Return False
        End Try
        Return False
    End Function

    Public Function ExtractAacFile(ByVal sourceFile As String, ByVal outputFile As String) As Integer
        Dim result As Integer
        Dim reader As BinaryReader
        Dim writer As BinaryWriter
        Dim inStream As FileStream
        Dim outStream As FileStream = Nothing
        writer = Nothing
        inStream = Nothing
        reader = Nothing
        ' The three parsing steps run in order and stop at the first False, since each needs
        ' fields the one before set; a False gives -1 before the output file is created.
        If Me.IsMp4File(sourceFile) AndAlso FindSoundTrack(sourceFile) AndAlso ReadTrackTables(sourceFile) Then
            Dim currentChunkSamples, chunkPosition, sampleIndex, samplesInChunk, chunkIndex, entryIndex, sampleInChunk As Integer
            Dim frame As Byte()
            Try
                outStream = New FileStream(outputFile, FileMode.Create)
                writer = New BinaryWriter(outStream)
                inStream = New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
                reader = New BinaryReader(inStream)
                ' Reading starts at the first chunk. currentChunkSamples begins with the first
                ' stsc count and carries over to chunks that have no stsc entry of their own.
                inStream.Seek(ChunkOffsets(0), SeekOrigin.Begin)
                chunkPosition = 0
                currentChunkSamples = ChunkSampleCounts(0)
                sampleIndex = 0
                ' The stco array has two zero slots after the real offsets, so this bound visits
                ' each real chunk once: with three offsets the upper bound is 4, and chunkIndex
                ' runs from 0 to 2.
                For chunkIndex = 0 To ChunkOffsets.GetUpperBound(0) - 2
                    ' A cancel keeps the partial output and still returns 0.
                    If AppConfig.CancelRequested Then
                        Exit For
                    End If
                    RaiseEvent ExtractProgress(CInt(SkinModule.Percent(chunkIndex, ChunkOffsets.GetUpperBound(0) - 2)))
                    chunkPosition = ChunkOffsets(chunkIndex)
                    samplesInChunk = currentChunkSamples
                    ' stsc numbers chunks from 1, hence chunkIndex + 1. The search stops one short
                    ' of the upper bound so that the extra zero slot is left out.
                    For entryIndex = 0 To ChunkIds.GetUpperBound(0) - 1
                        If ChunkIds(entryIndex) = chunkIndex + 1 Then
                            samplesInChunk = ChunkSampleCounts(entryIndex)
                            currentChunkSamples = samplesInChunk
                            Exit For
                        End If
                    Next
                    For sampleInChunk = 0 To samplesInChunk - 1
                        ' Each read is limited to the bytes left in the file, so a size past the
                        ' end gives a short or empty frame, and WriteAdtsFrame skips empty ones.
                        ' An index past the size table throws, and the catch returns -1.
                        frame = reader.ReadBytes(CInt(Math.Min(CLng(SampleSizes(sampleIndex)), inStream.Length - inStream.Position)))
                        Me.WriteAdtsFrame(frame, writer)
                        chunkPosition += SampleSizes(sampleIndex)
                        sampleIndex += 1
                    Next
                    ' chunkPosition ends where the reads left the stream, so a relative seek of
                    ' the next offset minus chunkPosition lands on the next chunk. For example, a
                    ' chunk at 1000 with samples of 200 and 300 ends at 1500, and a next offset of
                    ' 1800 gives a seek of 300.
                    If chunkIndex < ChunkOffsets.GetUpperBound(0) Then
                        inStream.Seek(ChunkOffsets(chunkIndex + 1) - chunkPosition, SeekOrigin.Current)
                    End If
                Next
                writer.Close()
                outStream.Close()
                reader.Close()
                inStream.Close()
                result = 0
            Catch ex As Exception
                If writer IsNot Nothing Then writer.Close()
                If outStream IsNot Nothing Then outStream.Close()
                If reader IsNot Nothing Then reader.Close()
                If inStream IsNot Nothing Then inStream.Close()
                Return -1
            End Try
            Return result
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Returns the top bits bits of value, moved down to the low end; for example, bits 8 yields
    ''' value &gt;&gt; 56.
    ''' </summary>
    Public Shared Function TakeTopBits(ByVal value As Long, ByVal bits As Integer) As Integer
        Dim result As Integer = CInt(Fix(value >> (64 - bits)))
        value <<= bits
        Return result
    End Function

    ''' <summary>
    ''' Shifts value left and appends data as a field bits wide. The mask 4294967295 &gt;&gt; (32 -
    ''' bits) keeps only those bits; for example, bits 13 gives 8191.
    ''' </summary>
    Public Shared Function PackBits(ByVal value As Long, ByVal bits As Integer, ByVal data As Integer) As Long
        Dim mask As Long = 4294967295L
        mask >>= 32 - bits
        value = (value << bits) Or (data And mask)
        Return value
    End Function

    ''' <summary>
    ''' Joins the bytes most significant first; for example, {&amp;HAC, &amp;H44} gives 172 * 256 +
    ''' 68 = 44100.
    ''' </summary>
    Private Shared Function BytesToInt(ByVal data As Byte()) As Integer
        Dim result As Integer = 0
        For i As Integer = 0 To data.Length - 1
            result <<= 8
            result += data(i) And 255
        Next
        Return result
    End Function

    ''' <summary>
    ''' Writes a 7-byte ADTS header (no CRC, AAC LC, the trak's rate index and channels) and then the
    ''' frame.
    ''' Frame length counts the header, so payloads up to 8184 bytes fit. Empty frames are skipped
    ''' and a write IOException is swallowed.
    ''' </summary>
    Private Sub WriteAdtsFrame(ByVal frame As Byte(), ByVal writer As BinaryWriter)
        If frame.Length < 1 Then
            Exit Sub
        End If
        Dim header As Long
        Dim frameLength As Integer = frame.Length
        header = 0
        ' Together these calls build 56 bits, holding the header fields in the order they are
        ' sent.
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
        header = PackBits(header, 13, 7 + frameLength)
        ' 2047 is the ADTS buffer-fullness value for variable rate, and the final 0 means one raw
        ' data block per frame.
        header = PackBits(header, 11, 2047)
        header = PackBits(header, 2, 0)
        Try
            ' Only seven of the Long's eight bytes carry header bits. In big-endian order the
            ' unused zero byte comes first, so writing from index 1 sends exactly the header.
            Dim headerBytes As Byte() = BitConverter.GetBytes(header)
            If BitConverter.IsLittleEndian Then
                Array.Reverse(headerBytes)
            End If
            writer.Write(headerBytes, 1, 7)
            writer.Write(frame, 0, frameLength)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' Receives the percent of chunks handled, which SkinModule.Percent computes from the chunk
    ''' index.
    ''' </summary>
    Public Delegate Sub ExtractProgressHandler(ByVal percent As Integer)

End Class
