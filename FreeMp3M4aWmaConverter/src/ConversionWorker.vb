Imports System.IO
Imports System.Threading

Public NotInheritable Class ConversionWorker

    Private _converter As avLib.converter
    ''' <summary>
    ''' Nothing until a thread is created; one per worker.
    ''' </summary>
    Private _thread As Thread

    ''' <summary>
    ''' Raised on the worker's thread with the percentage reported by a demuxer or the converter.
    ''' </summary>
    Public Event Progress(ByVal percent As Integer)
    ''' <summary>
    ''' Raised on the worker's thread once the last file is done or the run was cancelled.
    ''' </summary>
    Public Event Finished()

    ''' <summary>
    ''' Converts files(i) with tags(i) one after another on the worker's own thread.
    ''' </summary>
    Public Sub Start(ByVal files() As String, ByVal tags() As tagInfoMemory)
        AppConfig.CancelRequested = False
        _thread = New Thread(Sub() ConvertAll(files, tags))
        ' The track chooser is a window, so the thread is a single-threaded apartment.
        _thread.SetApartmentState(ApartmentState.STA)
        _thread.IsBackground = True
        _thread.Start()
    End Sub

    Public Sub Cancel()
        AppConfig.CancelRequested = True
        If _converter IsNot Nothing Then _converter.cancel()
    End Sub

    Friend Sub ConvertAll(ByVal files() As String, ByVal tags() As tagInfoMemory)
        _converter = CreateObject("avLib.converter")
        AddHandler _converter.done, AddressOf ReportProgress
        For index As Integer = 0 To files.Length - 1
            If AppConfig.CancelRequested Then Exit For
            ConvertFile(files(index), tags(index))
        Next
        RemoveHandler _converter.done, AddressOf ReportProgress
        RaiseEvent Finished()
    End Sub

    ''' <summary>
    ''' An AVI, MP4 or MKV file is first extracted by its demuxer to a raw stream; when the
    ''' demuxer fails the file is left unconverted.
    ''' </summary>
    Private Sub ConvertFile(ByVal file As String, ByVal tags As tagInfoMemory)
        Dim source As String = file
        Dim raw As String = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(file) & ".raw")
        Dim avi As New aviDemuxer
        Dim mp4 As New mp4Demuxer
        Dim mkv As New MKVDemuxer
        AddHandler avi.working, AddressOf ReportProgress
        AddHandler mp4.working, AddressOf ReportProgress
        AddHandler mkv.working, AddressOf ReportProgress
        Dim extracted As Boolean = True
        If avi.isfileAVI(file) Then
            extracted = avi.convert(file, raw)
            source = raw
        ElseIf mp4.isfileMP4(file) Then
            extracted = mp4.convert(file, raw) <> -1
            source = raw
        ElseIf mkv.isMKVFormat(file) Then
            extracted = mkv.scanRaw(file, raw)
            source = raw
        End If
        If extracted AndAlso Not AppConfig.CancelRequested Then Encode(source, file, tags)
        If source <> file Then System.IO.File.Delete(source)
    End Sub

    ''' <summary>
    ''' Converts source with the row's tags to MP3 or WMA, named after file, in ResolveFolder(file).
    ''' </summary>
    Private Sub Encode(ByVal source As String, ByVal file As String, ByVal tags As tagInfoMemory)
        _converter.setTaginfo(tags.myAlbum, tags.myArtist, tags.myComment, tags.myTrackGenre, tags.myTrackTile, tags.myTrackPosition, tags.myTrackYear)
        Dim target As String = Path.Combine(SkinModule.ResolveFolder(file), Path.GetFileNameWithoutExtension(file))
        If AppConfig.SelectedFormat = 1 Then
            _converter.setWmaParameters(AppConfig.Wma.Size, AppConfig.Wma.Rate, AppConfig.Wma.Channels)
            _converter.toWMA(source, target & ".wma")
        Else
            With AppConfig.Mp3
                _converter.setMp3Parameters(.Size, .Mode, .OffsetY, .OffsetX, .Height, .Width, .Variable, .Prefix, .Level, .Caption, .Title, .Rate, .Flags)
            End With
            _converter.toMP3(source, target & ".mp3", 0)
        End If
    End Sub

    Private Sub ReportProgress(ByVal percent As Integer)
        RaiseEvent Progress(percent)
    End Sub

    ''' <summary>
    ''' Fills AppConfig.Mp3 from the settings file's section called name: each key is the name of
    ''' one of Mp3's fields, and a missing key leaves that field as it is.
    ''' </summary>
    Public Sub LoadPreset(ByVal name As String)
        For Each field As Reflection.FieldInfo In GetType(AppConfig.Mp3Options).GetFields()
            Dim value As String = IniFile.ReadValue(name, field.Name, "")
            If value <> "" Then field.SetValue(AppConfig.Mp3, Convert.ChangeType(value, field.FieldType, Globalization.CultureInfo.InvariantCulture))
        Next
    End Sub

End Class
