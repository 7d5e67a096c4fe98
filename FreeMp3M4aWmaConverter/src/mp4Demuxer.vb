' Extracts the first sound track of an MP4 file as an AAC stream, writing an ADTS header before
' each sample. convert resets the Shared state and calls convertnow, which runs three passes over
' the input in a fixed order. isfileMP4 walks the top-level atoms and records moov and mdat;
' getAudioTrakInfo finds the sound trak inside moov and records its offset, size, rate index and
' channels; fillAudioTrakInfo reads that trak's stsc, stco and stsz tables into the Shared arrays.
' convertnow then walks the chunk addresses and copies each sample after its header. Because all
' this state is Shared, every instance works on the same tables.
Imports System
Imports System.IO
Imports System.Text

Public Class mp4Demuxer

    ''' <summary>
    ''' Atom type codes, compared with the 4-byte type word that follows each atom's size and is
    ''' read big-endian.
    ''' </summary>
    Private Shared FREE_ATOM As Integer = &H66726565
    Private Shared JUNK_ATOM As Integer = &H6A756E6B
    Private Shared MDAT_ATOM As Integer = &H6D646174
    Private Shared MOOV_ATOM As Integer = &H6D6F6F76
    Private Shared PNOT_ATOM As Integer = &H706E6F74
    Private Shared SKIP_ATOM As Integer = &H736B6970
    Private Shared WIDE_ATOM As Integer = &H77696465
    Private Shared PICT_ATOM As Integer = &H70696374
    Private Shared FTYP_ATOM As Integer = &H66747970
    Private Shared CMOV_ATOM As Integer = &H636D6F76
    Private Shared STCO_ATOM As Integer = &H7374636F
    Private Shared STSZ_ATOM As Integer = &H7374737A
    Private Shared CO64_ATOM As Integer = &H434F3634
    Private Shared TRAK_ATOM As Integer = &H7472616B
    Private Shared MDIA_ATOM As Integer = &H6D646961
    Private Shared MINF_ATOM As Integer = &H6D696E66
    Private Shared STBL_ATOM As Integer = &H7374626C
    Private Shared STSC_ATOM As Integer = &H73747363

    ''' <summary>
    ''' The size word plus the type word that open every atom. All offsets and counters below are in
    ''' bytes and include this preamble.
    ''' </summary>
    Shared ATOM_PREAMBLE_SIZE As Integer = 8

    ''' <summary>
    ''' Filled by fillAudioTrakInfo: the size of each sample from stsz, the file offset of each
    ''' chunk from stco, and, from stsc, each run's first chunk number and its samples per chunk.
    ''' </summary>
    Friend Shared listSampleSize() As Integer
    Friend Shared listChunksAddress() As Integer
    Friend Shared listchunkPos() As Integer
    Friend Shared listChunkSize() As Integer
    Friend Shared isMoovFound As Boolean = False
    Friend Shared mdatLocation As Integer = 0
    Friend Shared mdatSize As Integer = 0
    Friend Shared moovLocation As Integer = 0
    Friend Shared moovSize As Integer = 0
    Friend Shared audioTrakLocation As Integer = 0
    Friend Shared audioTrakSize As Integer = 0
    Friend Shared sampleCount As Integer = 0
    Friend Shared samplesPerChunk As Integer = 0
    Private Shared _sampleRateIndex As Integer
    Private Shared _channelConfig As Integer
    Public Event working(ByVal done As Integer)

    Public Overridable Function convert(ByVal input As String, ByVal output As String) As Integer
        ' Every Shared field is reset so a second conversion starts empty. The result is
        ' convertnow's: 0 on success, -1 otherwise.
        isMoovFound = False
        mdatLocation = 0
        mdatSize = 0
        moovLocation = 0
        moovSize = 0
        audioTrakLocation = 0
        audioTrakSize = 0
        sampleCount = 0
        samplesPerChunk = 0
        ReDim listSampleSize(0)
        ReDim listChunksAddress(0)
        ReDim listchunkPos(0)
        ReDim listChunkSize(0)
        Return convertnow(input, output)

    End Function

    Public Function isfileMP4(ByVal input As String) As Boolean
        Dim inData As FileStream = Nothing
        Dim sdata As BinaryReader = Nothing
        Dim retVal As Boolean
        Dim currentPos As Integer = 0
        Dim FoundMOOV As Boolean = False
        Dim data(3) As Byte
        Try
            inData = New FileStream(input, FileMode.Open, FileAccess.Read)
            sdata = New BinaryReader(inData)
            currentPos = 0

            ' Reads each top-level atom's size and type as big-endian Int32 values, then seeks
            ' past its body.
            While inData.Position < inData.Length
                Dim atomSize As Integer
                data = sdata.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(data)
                End If
                atomSize = BitConverter.ToInt32(data, 0)

                Dim atomType As Integer
                data = sdata.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(data)
                End If
                atomType = BitConverter.ToInt32(data, 0)

                currentPos += ATOM_PREAMBLE_SIZE

                ' Top-level stsz and stco are accepted here as well. A cmov or any other unlisted
                ' type rejects the file at once.
                If (atomType <> FREE_ATOM) And (atomType <> JUNK_ATOM) And (atomType <> MDAT_ATOM) And (atomType <> MOOV_ATOM) And (atomType <> PNOT_ATOM) And (atomType <> SKIP_ATOM) And (atomType <> WIDE_ATOM) And (atomType <> PICT_ATOM) And (atomType <> STSZ_ATOM) And (atomType <> STCO_ATOM) And (atomType <> FTYP_ATOM) Then
                    sdata.Close()
                    inData.Close()
                    retVal = False
                    GoTo Failed
                End If

                ' An ftyp sets FoundMOOV just as a moov does, so either one is enough for the
                ' method to return True.
                If atomType = FTYP_ATOM Then
                    FoundMOOV = True
                End If


                ' Locations mark the atom's start, header included, because currentPos has already
                ' moved past the 8-byte preamble.
                If atomType = MDAT_ATOM Then
                    mdatLocation = currentPos - ATOM_PREAMBLE_SIZE
                    mdatSize = atomSize
                End If

                If (atomType = MOOV_ATOM) Then
                    FoundMOOV = True
                    moovLocation = currentPos - ATOM_PREAMBLE_SIZE
                    moovSize = atomSize
                    isMoovFound = True
                End If

                ' Sizes below 8 stop the walk: 0 (atom runs to end of file), 1 (64-bit size
                ' follows) and values above Int32.MaxValue that read as negative.
                If atomSize - ATOM_PREAMBLE_SIZE < 0 Then
                    Exit While
                End If
                currentPos += (atomSize - ATOM_PREAMBLE_SIZE)
                inData.Seek(CLng(atomSize - ATOM_PREAMBLE_SIZE), SeekOrigin.Current)
            End While

            sdata.Close()
            inData.Close()


        Catch exc As Exception
            If sdata IsNot Nothing Then sdata.Close()
            If inData IsNot Nothing Then inData.Close()

            retVal = False
            GoTo Failed
        End Try

        ' Reached when the walk ends normally or stops at a small size. The result is whether an
        ' ftyp or a moov was seen.
        Return FoundMOOV

Failed:
        Return retVal
    End Function


    ''' <summary>
    ''' Scans moov's direct children for the first trak whose hdlr box names the handler type soun,
    ''' and records that trak's start and size, and the rate index and channels of its mp4a entry.
    ''' </summary>
    Public Shared Function getAudioTrakInfo(ByVal input As String) As Boolean
        Dim inData As FileStream = Nothing
        Dim sdata As BinaryReader = Nothing
        Dim retVal As Boolean
        Dim currentPos As Integer = 0
        Dim data(3) As Byte
        Try
            inData = New FileStream(input, FileMode.Open, FileAccess.Read)
            sdata = New BinaryReader(inData)
            currentPos = 0
            ' Needs moovLocation and moovSize from isfileMP4. The moov header is skipped so that
            ' nowReading counts bytes from moov's start, which matches moovSize.
            inData.Seek(moovLocation, SeekOrigin.Begin)
            Dim nowReading As Integer = 0

            nowReading += ATOM_PREAMBLE_SIZE
            inData.Seek(ATOM_PREAMBLE_SIZE, SeekOrigin.Current)

            While nowReading < moovSize
                Dim atomSize As Integer
                Dim atomType As Integer

                data = sdata.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(data)
                End If
                atomSize = BitConverter.ToInt32(data, 0)

                data = sdata.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(data)
                End If
                atomType = BitConverter.ToInt32(data, 0)
                ' A child smaller than 8 bytes, or one running past the end of the file, throws;
                ' the Catch turns that into False.
                checkAtomSize(atomSize, inData)

                If (atomType = TRAK_ATOM) Then
                    ' The whole trak body is read, so after a non-sound trak the stream already
                    ' sits at the next sibling and needs no seek.
                    Dim buffer() As Byte = sdata.ReadBytes(atomSize - ATOM_PREAMBLE_SIZE)


                    ' The handler type follows hdlr's version/flags and pre_defined words.
                    Dim text As String = Encoding.ASCII.GetString(buffer)
                    ' IndexOf finds the first hdlr in the trak. Mid is 1-based, so hdlr + 13 is
                    ' the 0-based offset hdlr + 12, past the 4-byte name, the version/flags and
                    ' pre_defined.
                    Dim hdlr As Integer = text.IndexOf("hdlr")
                    If hdlr >= 0 AndAlso Mid(text, hdlr + 13, 4) = "soun" Then
                        ' mp4a holds the rate's integer part at 28; the channels come from esds.
                        Dim mp4a As Integer = text.IndexOf("mp4a")
                        _channelConfig = getChannelsFromEsds(buffer)
                        ' bytesToInt reads the two bytes big-endian: &HAC and &H44 give 44100.
                        _sampleRateIndex = aviDemuxer.getIndexFromSampleRate(bytesToInt({buffer(mp4a + 28), buffer(mp4a + 29)}))
                        ' nowReading has not yet moved past this trak, so it is the trak's offset
                        ' within moov, and the sum is its offset in the file.
                        audioTrakLocation = moovLocation + nowReading
                        audioTrakSize = atomSize

                        sdata.Close()
                        Return True

                    End If
                Else
                    inData.Seek(atomSize - ATOM_PREAMBLE_SIZE, SeekOrigin.Current)
                End If

                nowReading += atomSize
            End While

            sdata.Close()
            inData.Close()


        Catch exc As Exception

            If sdata IsNot Nothing Then sdata.Close()
            If inData IsNot Nothing Then inData.Close()

            retVal = False

            GoTo Failed
        End Try

        ' Reached when no sound trak is found among moov's children.
        Return False

Failed:
        Return retVal
    End Function

    Public Shared Function fillAudioTrakInfo(ByVal input As String) As Boolean
        ' Each table branch adds to nowReading exactly the bytes it reads, keeping the walk in
        ' step with audioTrakSize. Requires audioTrakLocation and audioTrakSize from
        ' getAudioTrakInfo. The stsc, stco and stsz tables are handled whatever order they come
        ' in.
        Dim inData As FileStream = Nothing
        Dim sdata As BinaryReader = Nothing
        Dim retVal As Boolean
        Dim nowReading As Integer = 0
        Dim data(3) As Byte
        Dim foundStbl As Boolean = False
        Dim foundStsz As Boolean = False

        Try
            inData = New FileStream(input, FileMode.Open, FileAccess.Read)
            sdata = New BinaryReader(inData)
            nowReading = ATOM_PREAMBLE_SIZE

            ' Skips the trak header, which nowReading counts like audioTrakSize does.
            inData.Seek(audioTrakLocation + ATOM_PREAMBLE_SIZE, SeekOrigin.Begin)

            While nowReading < audioTrakSize
                Dim atomSize As Integer
                Dim atomType As Integer

                data = sdata.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(data)
                End If
                atomSize = BitConverter.ToInt32(data, 0)

                data = sdata.ReadBytes(4)
                If BitConverter.IsLittleEndian Then
                    Array.Reverse(data)
                End If
                atomType = BitConverter.ToInt32(data, 0)
                checkAtomSize(atomSize, inData)

                ' For these containers only the header is consumed and reading carries on inside
                ' them, which is how the walk descends without recursion. GoTo NextAtom acts as
                ' Continue While.
                If atomType = MDIA_ATOM Then
                    nowReading += ATOM_PREAMBLE_SIZE
                    GoTo NextAtom
                End If

                If atomType = MINF_ATOM Then
                    nowReading += ATOM_PREAMBLE_SIZE
                    GoTo NextAtom
                End If

                If atomType = STBL_ATOM Then
                    nowReading += ATOM_PREAMBLE_SIZE
                    GoTo NextAtom
                End If
                ' Each stsc entry holds a 1-based first chunk number, a samples-per-chunk count
                ' and a sample description index; the index is read and dropped.
                If atomType = STSC_ATOM Then
                    Dim nowreadingSTSC As Integer = 0
                    Dim sampleToChunk As Integer
                    Dim nSampleToChunk As Integer

                    nowReading += ATOM_PREAMBLE_SIZE


                    nowreadingSTSC += ATOM_PREAMBLE_SIZE

                    data = sdata.ReadBytes(4)
                    If BitConverter.IsLittleEndian Then
                        Array.Reverse(data)
                    End If
                    ' sampleToChunk receives the version/flags word. Only the entry count after it
                    ' is used.
                    sampleToChunk = BitConverter.ToInt32(data, 0)


                    data = sdata.ReadBytes(4)
                    If BitConverter.IsLittleEndian Then
                        Array.Reverse(data)
                    End If
                    nSampleToChunk = BitConverter.ToInt32(data, 0)
                    nowReading += ATOM_PREAMBLE_SIZE
                    ' 16 bytes come before the entries (header, version/flags and count), and each
                    ' entry takes 12. A 40-byte atom therefore allows at most 2 entries.
                    If nSampleToChunk < 0 OrElse nSampleToChunk > (atomSize - 16) \ 12 Then
                        Throw New InvalidDataException()
                    End If

                    ' ReDim sets the upper bound to nSampleToChunk, one slot more than there are
                    ' entries. convertnow scans only up to upper bound - 1, so the spare zero slot
                    ' is never matched.
                    ReDim listchunkPos(nSampleToChunk)
                    ReDim listChunkSize(nSampleToChunk)
                    For i As Integer = 0 To nSampleToChunk - 1
                        data = sdata.ReadBytes(4)
                        If BitConverter.IsLittleEndian Then
                            Array.Reverse(data)
                        End If
                        listchunkPos(i) = BitConverter.ToInt32(data, 0)

                        data = sdata.ReadBytes(4)
                        If BitConverter.IsLittleEndian Then
                            Array.Reverse(data)
                        End If
                        listChunkSize(i) = BitConverter.ToInt32(data, 0)

                        data = sdata.ReadBytes(4)

                        nowReading += 12
                        nowreadingSTSC += 12


                    Next

                ElseIf atomType = STCO_ATOM Then
                    Dim nowreadingSTCO As Integer = 0

                    nowReading += ATOM_PREAMBLE_SIZE
                    ' Version/flags and the entry count are skipped. Addresses are read until the
                    ' atom's declared size is used up, so the count field is not consulted. The
                    ' table keeps two zero slots past them: convertnow stops two short of its
                    ' upper bound, at the last chunk.
                    data = sdata.ReadBytes(4)
                    data = sdata.ReadBytes(4)
                    nowReading += ATOM_PREAMBLE_SIZE
                    nowreadingSTCO += (ATOM_PREAMBLE_SIZE * 2)
                    ' A 28-byte stco leaves 12 bytes, which is 3 addresses. The upper bound is (12
                    ' \ 4) + 1 = 4, the addresses fill slots 0 to 2, and slots 3 and 4 stay 0.
                    ReDim listChunksAddress((atomSize - nowreadingSTCO) \ 4 + 1)
                    Dim jm As Integer = 0
                    While (nowreadingSTCO < atomSize)
                        data = sdata.ReadBytes(4)
                        If BitConverter.IsLittleEndian Then
                            Array.Reverse(data)
                        End If

                        listChunksAddress(jm) = BitConverter.ToInt32(data, 0)
                        nowReading += 4
                        nowreadingSTCO += 4
                        jm += 1
                    End While
                    foundStbl = True
                ElseIf atomType = STSZ_ATOM Then
                    ' The version/flags and the uniform sample size are skipped; the table is read
                    ' as one size per sample.
                    nowReading += ATOM_PREAMBLE_SIZE
                    data = sdata.ReadBytes(4)
                    data = sdata.ReadBytes(4)
                    nowReading += ATOM_PREAMBLE_SIZE
                    data = sdata.ReadBytes(4)
                    If BitConverter.IsLittleEndian Then
                        Array.Reverse(data)
                    End If
                    sampleCount = BitConverter.ToInt32(data, 0)
                    ' 20 bytes come before the sizes (header, version/flags, uniform size and
                    ' count), then 4 bytes per sample. A count larger than the atom can hold
                    ' throws, and that includes a uniform-size stsz with no table.
                    If sampleCount < 0 OrElse sampleCount > (atomSize - 20) \ 4 Then
                        Throw New InvalidDataException()
                    End If
                    ReDim listSampleSize(sampleCount)
                    Dim j As Integer = 0
                    nowReading += 4
                    While (j < sampleCount)
                        data = sdata.ReadBytes(4)
                        If BitConverter.IsLittleEndian Then
                            Array.Reverse(data)
                        End If
                        listSampleSize(j) = BitConverter.ToInt32(data, 0)
                        ' Each size must fit within the file length, which bounds the ReadBytes
                        ' calls in convertnow.
                        If listSampleSize(j) < 0 OrElse listSampleSize(j) > inData.Length Then
                            Throw New InvalidDataException()
                        End If
                        nowReading += 4
                        j += 1
                    End While
                    foundStsz = True
                Else
                    ' Any other child, co64 included, is skipped whole. A trak that has co64 and
                    ' no stco leaves foundStbl False, so the method returns False.
                    inData.Seek(CLng(atomSize - ATOM_PREAMBLE_SIZE), SeekOrigin.Current)
                    nowReading += atomSize
                End If
NextAtom:
            End While
            sdata.Close()
            inData.Close()

            If foundStsz And foundStbl Then
                retVal = True
                GoTo Found
            End If
        Catch exc As Exception


            If sdata IsNot Nothing Then sdata.Close()
            If inData IsNot Nothing Then inData.Close()

            retVal = False

            GoTo Failed
        End Try

        ' Reached when either table is missing; the function's default result is False.
        Exit Function
Found:
        Return retVal
Failed:
        Return retVal
    End Function


    Public Function convertnow(ByVal input As String, ByVal output As String) As Integer
        If isfileMP4(input) Then
            If mp4Demuxer.getAudioTrakInfo(input) Then
                If mp4Demuxer.fillAudioTrakInfo(input) Then
                    Dim outFile As FileStream = Nothing
                    Dim outData As BinaryWriter = Nothing
                    Dim inDataF As FileStream = Nothing
                    Dim sdata As BinaryReader = Nothing
                    Dim nowAddress As Integer
                    Dim nowSize As Integer
                    Dim nowSample As Integer
                    Dim sampleToCome As Integer

                    Try
                        outFile = New FileStream(output, FileMode.Create)
                        outData = New BinaryWriter(outFile)

                        inDataF = New FileStream(input, FileMode.Open, FileAccess.Read)
                        sdata = New BinaryReader(inDataF)


                        ' Reading starts at the first chunk's offset. nowSize starts as the first
                        ' stsc run's count and holds until a later run begins.
                        inDataF.Seek(listChunksAddress(0), SeekOrigin.Begin)
                        nowAddress = 0
                        nowSize = listChunkSize(0)
                        nowSample = 0
                        For i As Integer = 0 To listChunksAddress.GetUpperBound(0) - 2
                            If AppConfig.CancelRequested Then Exit For
                            RaiseEvent working(SkinModule.Percent(i, listChunksAddress.GetUpperBound(0) - 2))
                            ' nowAddress tracks the stream position: it starts at the chunk's
                            ' offset and grows by each sample size read.
                            nowAddress = listChunksAddress(i)
                            sampleToCome = nowSize
                            ' stsc first-chunk numbers are 1-based, so chunk i matches an entry
                            ' whose value is i + 1. With runs (1, 10) and (5, 8), chunks at i 0 to
                            ' 3 hold 10 samples each and chunks from i 4 on hold 8. A chunk with
                            ' no matching entry keeps the count already in nowSize.
                            For k As Integer = 0 To listchunkPos.GetUpperBound(0) - 1
                                If listchunkPos(k) = i + 1 Then
                                    sampleToCome = listChunkSize(k)
                                    nowSize = sampleToCome
                                    Exit For
                                End If
                            Next
                            For j As Integer = 0 To sampleToCome - 1
                                ' Samples within a chunk are read back to back. nowSample keeps
                                ' counting across all chunks as it indexes listSampleSize.
                                Dim aac() As Byte = sdata.ReadBytes(listSampleSize(nowSample))
                                writeAACHeader(aac, outData)
                                nowAddress += listSampleSize(nowSample)
                                nowSample += 1
                            Next

                            If i < listChunksAddress.GetUpperBound(0) Then
                                ' The relative seek skips whatever lies between the end of this
                                ' chunk and the start of the next. For example, a chunk at 1000
                                ' holding samples of 200 and 300 bytes ends at 1500, so a next
                                ' chunk at 4000 needs a seek of 2500.
                                inDataF.Seek(listChunksAddress(i + 1) - nowAddress, SeekOrigin.Current)
                            End If
                        Next
                        outData.Close()
                        outFile.Close()

                        sdata.Close()
                        inDataF.Close()

                        ' A cancel request also ends here, returning 0 with a partial output file.
                        Return 0
                    Catch exc As Exception
                        ' Any exception closes whichever streams were opened and falls through to
                        ' Return -1.
                        If outData IsNot Nothing Then outData.Close()
                        If outFile IsNot Nothing Then outFile.Close()

                        If sdata IsNot Nothing Then sdata.Close()
                        If inDataF IsNot Nothing Then inDataF.Close()
                    End Try

                End If
            End If

        End If

        Return -1

    End Function

    ''' <summary>
    ''' Returns the high length bits of x, as MKVDemuxer.Read does.
    ''' </summary>
    Public Shared Function Read(ByVal x As Long, ByVal length As Integer) As Integer
        Dim value As Integer

        value = Fix(x >> 64 - length)
        x = x << length

        Return value
    End Function



    ''' <summary>
    ''' Shifts x left by length and ORs in the low length bits of value. For example, length 4 with
    ''' value 11 turns &amp;HFFF into &amp;HFFFB.
    ''' </summary>
    Public Shared Function Write(ByVal x As Long, ByVal length As Integer, ByVal value As Integer) As Long
        Dim m As Long = 4294967295L
        m = m >> 32 - length
        x = x << length Or ((value And m))
        Return x
    End Function

    ''' <summary>
    ''' The channel configuration of the AudioSpecificConfig in a trak's esds, past the ES and
    ''' decoder config descriptors' fixed fields (3 and 13 bytes); a descriptor's length bytes with
    ''' the top bit set go on. mp4a's own channel count is often the template value 2.
    ''' </summary>
    Friend Shared Function getChannelsFromEsds(ByVal trak() As Byte) As Integer
        ' The +8 skips the 4-byte name and the version/flags word, landing on the ES descriptor's
        ' tag.
        Dim config As Integer = Encoding.ASCII.GetString(trak).IndexOf("esds") + 8
        ' Each pass skips one descriptor's tag byte, its length bytes (bytes of &H80 and above
        ' mean more follow) and its fixed fields. These are 3 for the ES descriptor, 13 for the
        ' decoder config and 0 for the decoder-specific info, which leaves config on the first
        ' byte of the AudioSpecificConfig.
        For Each fields As Integer In {3, 13, 0}
            config += 1
            While trak(config) >= &H80
                config += 1
            End While
            config += 1 + fields
        Next
        ' The AudioSpecificConfig starts with 5 bits of object type and 4 bits of rate index, so
        ' the 4 channel bits are bits 6 to 3 of its second byte. For example, &H12 &H10 gives
        ' (&H10 >> 3) And 15 = 2.
        Return (trak(config + 1) >> 3) And 15
    End Function

    ''' <summary>
    ''' The check is measured from the current position, just after the 8-byte header, so the body
    ''' must fit in what remains of the stream. Sizes 0 and 1 fail the first test.
    ''' </summary>
    Private Shared Sub checkAtomSize(ByVal atomSize As Integer, ByVal stream As Stream)
        If atomSize < ATOM_PREAMBLE_SIZE OrElse CLng(atomSize) - ATOM_PREAMBLE_SIZE > stream.Length - stream.Position Then
            Throw New InvalidDataException()
        End If
    End Sub

    ''' <summary>
    ''' Combines the bytes big-endian: each new byte shifts the running total up by 8 bits.
    ''' </summary>
    Private Shared Function bytesToInt(ByVal bytes() As Byte) As Integer
        Dim val As Integer = 0
        For i As Integer = 0 To bytes.Length - 1
            val = val << 8
            val = val + (bytes(i) And &HFF)
        Next
        Return val
    End Function

    ''' <summary>
    ''' ADTS header as in MKVDemuxer: AAC LC with the trak's rate index and channels, no CRC.
    ''' Only the frame length, 7 + payload, varies.
    ''' </summary>
    Private Sub writeAACHeader(ByVal chunk() As Byte, ByVal inDos As BinaryWriter)
        If chunk.Length < 1 Then
            Exit Sub
        End If
        Dim header As Long
        Dim read As Integer = chunk.Length

        header = 0
        'adts_fixed_header info
        header = Write(header, 12, &HFFF)
        header = Write(header, 1, 0)
        header = Write(header, 2, 0)
        header = Write(header, 1, 1)
        ' The profile is the constant 1, while the rate index and channels come from
        ' getAudioTrakInfo's results.
        header = Write(header, 2, 1)
        header = Write(header, 4, _sampleRateIndex)
        header = Write(header, 1, 0)
        header = Write(header, 3, _channelConfig)
        'adts_variable_header info
        header = Write(header, 1, 0)
        header = Write(header, 1, 0)
        header = Write(header, 1, 0)
        header = Write(header, 1, 0)
        ' A frame length above 8191 keeps only its low 13 bits, because Write masks the value.
        header = Write(header, 13, 7 + read)
        header = Write(header, 11, &H7FF)
        header = Write(header, 2, 0)
        'raw_data_block info

        Try
            Dim buff() As Byte = BitConverter.GetBytes(header)
            If BitConverter.IsLittleEndian Then
                Array.Reverse(buff)
            End If

            ' Byte 0 of the reversed buffer is the Long's top byte, which the 56-bit header leaves
            ' at 0, so the 7 bytes after it are written. An IOException from either write is
            ' caught and ignored.
            inDos.Write(buff, 1, 7)
            inDos.Write(chunk, 0, read)
        Catch e As IOException
        End Try

    End Sub


End Class
