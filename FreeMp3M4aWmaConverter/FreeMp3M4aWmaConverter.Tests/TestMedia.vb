Imports System.Diagnostics

''' <summary>
''' Media made by ffmpeg for the tests, once per run, and read back with ffprobe.
''' </summary>
Module TestMedia

    Private _folder As String

    Function Folder() As String
        If _folder Is Nothing Then
            _folder = Path.Combine(Path.GetTempPath(), "converter-tests-" & Process.GetCurrentProcess().Id)
            Directory.CreateDirectory(_folder)
            Const Sine As String = "-f lavfi -i sine=frequency={0}:duration={1} "
            Const Video As String = "-f lavfi -i testsrc=size=64x48:rate=10:duration=3 "
            Make("a.mp3", String.Format(Sine, 440, 3) & "-ac 2 -ar 44100 -metadata title=""First Song"" -metadata track=3")
            Make("b.mp3", String.Format(Sine, 550, 3) & "-ac 2 -ar 44100 -metadata title=""Second Song"" -metadata track=7")
            Make("c.m4a", String.Format(Sine, 660, 3) & "-ac 2 -ar 44100 -c:a aac -use_editlist 0")
            Make("d.wav", String.Format(Sine, 330, 3) & "-ac 2 -ar 44100")
            Make("e.avi", Video & String.Format(Sine, 770, 3) & "-ac 2 -ar 44100 -c:v mpeg4 -c:a aac")
            Make("f.avi", Video & String.Format(Sine, 880, 3) & "-ac 2 -ar 44100 -c:v mpeg4 -c:a libmp3lame")
            Make("g.mkv", String.Format(Sine, 220, 3) & String.Format(Sine, 1000, 5) & "-map 0 -map 1 -ac 2 -ar 44100 -c:a aac -metadata:s:a:0 title=Low -metadata:s:a:1 title=High")
            Make("h.mkv", String.Format(Sine, 300, 2) & String.Format(Sine, 900, 4) & "-map 0 -map 1 -ac 2 -ar 44100 -c:a aac -metadata:s:a:0 title=Left -metadata:s:a:1 title=Right")
            Make("i.mkv", String.Format(Sine, 440, 2) & "-ac 2 -ar 44100 -c:a libmp3lame")
            Make("j.mkv", String.Format(Sine, 440, 2) & "-ac 1 -ar 22050 -c:a aac")
            Make("j.aac", "-i """ & Sample("j.mkv") & """ -c copy")
            Make("k.mkv", String.Format(Sine, 440, 2) & "-ac 2 -ar 48000 -c:a ac3")
            Make("k.ac3", "-i """ & Sample("k.mkv") & """ -c copy")
            Make("l.m4a", String.Format(Sine, 660, 2) & "-ac 1 -ar 48000 -c:a aac")
            Make("long.wav", String.Format(Sine, 440, 1800) & "-ac 1 -ar 8000")
        End If
        Return _folder
    End Function

    Function Sample(ByVal name As String) As String
        Return Path.Combine(Folder(), name)
    End Function

    Private Sub Make(ByVal name As String, ByVal arguments As String)
        Run("ffmpeg", "-loglevel error -y " & arguments & " """ & Path.Combine(_folder, name) & """")
    End Sub

    ''' <summary>
    ''' The first audio stream's codec, the title and track tags and the duration in seconds,
    ''' joined by |.
    ''' </summary>
    Function Probe(ByVal file As String) As String
        Return Run("ffprobe", "-v error -select_streams a:0 -show_entries stream=codec_name:format=duration:format_tags=title,track -of compact=p=0:nk=1 """ & file & """").Trim().Replace(vbLf, "|")
    End Function

    Private Function Run(ByVal program As String, ByVal arguments As String) As String
        Dim start As New ProcessStartInfo(program, arguments)
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.RedirectStandardError = True
        Using running As Process = Process.Start(start)
            Dim output As String = running.StandardOutput.ReadToEnd() & running.StandardError.ReadToEnd()
            running.WaitForExit()
            Return output
        End Using
    End Function

End Module
