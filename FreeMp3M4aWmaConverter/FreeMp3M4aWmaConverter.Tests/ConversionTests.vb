Imports FreeMp3M4aWmaConverter

''' <summary>
''' Conversion through ConversionWorker, its demuxers and the converter, as the main window starts it.
''' </summary>
Public Class ConversionTests

    Private ReadOnly _output As String

    Public Sub New()
        _output = Path.Combine(TestMedia.Folder(), "out-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_output)
        AppConfig.OutputFolder = _output
        AppConfig.SaveToSourceFolder = False
        AppConfig.CancelRequested = False
        AppConfig.SelectedFormat = 0
        AppConfig.Mp3 = New AppConfig.Mp3Options
        AppConfig.Wma = New AppConfig.WmaOptions
    End Sub

    Private Shared Function Tagged(ByVal title As String) As tagInfoMemory
        Dim tags As New tagInfoMemory
        tags.myAlbum = "Album"
        tags.myArtist = "Artist"
        tags.myTrackTile = title
        tags.myTrackPosition = "5"
        tags.myTrackYear = "2001"
        Return tags
    End Function

    Private Sub Convert(ByVal ParamArray names() As String)
        Dim files(names.Length - 1) As String
        Dim tags(names.Length - 1) As tagInfoMemory
        For index As Integer = 0 To names.Length - 1
            files(index) = TestMedia.Sample(names(index))
            tags(index) = Tagged("Title " & names(index))
        Next
        Dim worker As New ConversionWorker
        worker.ConvertAll(files, tags)
    End Sub

    <Fact>
    Public Sub ConvertsWavMp3M4aAndAviToMp3WithTheirTags()
        Convert("d.wav", "a.mp3", "c.m4a", "e.avi", "f.avi")
        For Each name As String In {"d", "a", "c", "e", "f"}
            Dim probe As String = TestMedia.Probe(Path.Combine(_output, name & ".mp3"))
            Assert.StartsWith("mp3|", probe)
            Assert.Contains("|Title " & name & ".", probe)
            Assert.EndsWith("|5", probe)
        Next
    End Sub

    <Fact>
    Public Sub ConvertsToWmaWhenWmaIsChosen()
        AppConfig.SelectedFormat = 1
        Convert("d.wav", "c.m4a")
        For Each name As String In {"d", "c"}
            Dim probe As String = TestMedia.Probe(Path.Combine(_output, name & ".wma"))
            Assert.StartsWith("wmav2|", probe)
            Assert.Contains("|Title " & name & ".", probe)
        Next
    End Sub

    ''' <summary>
    ''' g.mkv holds Low (3 s) and High (5 s); the chooser's second entry is taken. h.mkv, next in the
    ''' list, must offer only its own two tracks.
    ''' </summary>
    <Fact>
    Public Sub MkvWithTwoTracksConvertsTheChosenTrack()
        Dim offered As New List(Of String)
        Using chooser As New Timer
            chooser.Interval = 100
            AddHandler chooser.Tick,
                Sub()
                    For Each form As Form In Application.OpenForms
                        Dim tracks As ComboBox = TryCast(form.Controls("TrackComboBox"), ComboBox)
                        If tracks Is Nothing OrElse Not form.Visible Then Continue For
                        offered.Add(String.Join(",", tracks.Items.Cast(Of Object)()))
                        tracks.SelectedIndex = 1
                        form.Close()
                        Exit For
                    Next
                End Sub
            chooser.Start()
            Convert("g.mkv", "h.mkv")
        End Using
        Assert.Equal({"Low,High", "Left,Right"}, offered)
        Assert.Matches("^mp3\|5\.", TestMedia.Probe(Path.Combine(_output, "g.mp3")))
        Assert.Matches("^mp3\|4\.", TestMedia.Probe(Path.Combine(_output, "h.mp3")))
    End Sub

    ''' <summary>
    ''' A damaged M4A (its moov cut off) and an MKV whose audio is MP3, which MKVDemuxer does not
    ''' extract, are left unconverted; the file after them is converted.
    ''' </summary>
    <Fact>
    Public Sub FilesADemuxerRejectsAreLeftAndTheOthersGoOn()
        Dim whole() As Byte = File.ReadAllBytes(TestMedia.Sample("c.m4a"))
        File.WriteAllBytes(TestMedia.Sample("damaged.m4a"), whole.Take(whole.Length - 300).ToArray())
        Convert("damaged.m4a", "i.mkv", "a.mp3")
        Assert.False(File.Exists(Path.Combine(_output, "damaged.mp3")))
        Assert.False(File.Exists(Path.Combine(_output, "i.mp3")))
        Assert.StartsWith("mp3|", TestMedia.Probe(Path.Combine(_output, "a.mp3")))
    End Sub

    <Fact>
    Public Sub CancelStopsALongConversion()
        Dim worker As New ConversionWorker
        Dim started As New Threading.ManualResetEvent(False)
        Dim finished As New Threading.ManualResetEvent(False)
        AddHandler worker.Progress, Sub(percent) started.Set()
        AddHandler worker.Finished, Sub() finished.Set()
        worker.Start({TestMedia.Sample("long.wav"), TestMedia.Sample("a.mp3")}, {Tagged("Long"), Tagged("Next")})
        Assert.True(started.WaitOne(30000))
        worker.Cancel()
        Assert.True(finished.WaitOne(10000))
        Assert.False(File.Exists(Path.Combine(_output, "long.mp3")))
        Assert.False(File.Exists(Path.Combine(_output, "a.mp3")))
    End Sub

End Class
