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
            files(index) = TestMedia.File(names(index))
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

End Class
