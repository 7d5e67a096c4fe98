' Shared helper routines for path splitting, number and time formatting, shell launching, choosing
' the output folder, moving settings between the INI store and the global AppConfig object, and
' building text keys from AppConfig's format settings. Every literal these routines compare or
' join comes from LookupStrings.LookupString, including the path separator (-279414951), so the
' same keys and separators are used everywhere. LoadSettings fills AppConfig, beginning with
' InitDataFolder, and SaveSettings writes the same section and key pairs back. ResolveFolder and
' the Build*Key functions only read AppConfig, so they give INI-based results only after
' LoadSettings has run.
Imports System.IO

Module SkinModule
    ''' <summary>
    ''' Declare binds each USkin.dll entry point by its Alias name when that function is first
    ''' called, so a missing DLL surfaces at the first call rather than at module load.
    ''' </summary>
    Public Declare Function InitSkin Lib "USkin.dll" Alias "USkinInit" (ByVal Xres As String, ByVal Yres As String, ByVal Path As String) As Long
    Public Declare Function LoadSkin Lib "USkin.dll" Alias "USkinLoadSkin" (ByVal SkinName As String) As Object
    Public Declare Function ExitSkin Lib "USkin.dll" Alias "USkinExit" (ByVal ExitMode As Long) As Long
    Public Declare Function RemoveSkin Lib "USkin.dll" Alias "USkinRemoveSkin" (ByVal Hwnd As Long) As Long
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Int32, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Int32) As Int32
    Private Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As Long

    ''' <summary>
    ''' One module-level ConversionWorker, created when the module is first used and shared by every
    ''' caller that references SkinModule.Worker.
    ''' </summary>
    Public Worker As New ConversionWorker

    ''' <summary>
    ''' Scans backwards from the last character for the separator and returns everything up to and
    ''' including it. For example, with a 10-character path whose last separator is at position 4,
    ''' the result is Mid(path, 1, 4). If there is no separator, or the path is empty, the result is
    ''' an empty string.
    ''' </summary>
    Function ParentDirectory(ByVal path As String) As String
        Dim result As String
        Dim index As Integer
        Dim folder As String = String.Empty
        For index = path.Length To 1 Step -1
            If Mid(path, index, 1) = LookupStrings.LookupString(-279414951) Then
                ' The prefix keeps the separator itself, so results can be joined directly with a
                ' file name.
                folder = Mid(path, 1, index)
                Exit For
            End If
        Next
        result = folder
        Return result
    End Function
    ''' <summary>
    ''' Counterpart of ParentDirectory: it returns the characters after the last separator. For a
    ''' 10-character path with the last separator at 4, the result is Mid(path, 5, 6). If no
    ''' separator is found, the result is empty rather than the whole input, and a path ending in a
    ''' separator also gives an empty string.
    ''' </summary>
    Function FileNameOf(ByVal path As String) As String
        Dim result As String
        Dim index As Integer
        Dim fileName As String = String.Empty
        For index = path.Length To 1 Step -1
            If Mid(path, index, 1) = LookupStrings.LookupString(-279414951) Then
                fileName = Mid(path, index + 1, path.Length - index)
                Exit For
            End If
        Next
        result = fileName
        Return result
    End Function
    ''' <summary>
    ''' ByRef, so the caller's variable itself is extended. A separator is appended only when the
    ''' last character is not already one, which keeps repeated calls from doubling it.
    ''' </summary>
    Sub EnsureTrailingSeparator(ByRef path As String)
        If Right(path, 1) <> LookupStrings.LookupString(-279414951) Then
            path = path & LookupStrings.LookupString(-279414951)
        End If
    End Sub
    ''' <summary>
    ''' Integer percentage of value over total. Both are converted to Double before dividing, so
    ''' integer division never truncates early. For example, 1 of 3 gives 0.3333 × 100 = 33.33 and
    ''' then 33. Math.Round with zero digits rounds halves to the even neighbour, so 12.5 becomes
    ''' 12. A total of zero or less returns 0 instead of dividing.
    ''' </summary>
    Function Percent(ByVal value As Long, ByVal total As Long) As Long
        Dim ratio, divisor As Double
        If total > 0 Then
            divisor = total
            ratio = value
            ratio /= divisor
            ratio *= 100
            Return Math.Round(ratio, 0)
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Runs ShellExecute with the operation verb from lookup -279422818 on file, with parameters
    ''' and working folder, and returns its result code.
    ''' </summary>
    Function ShellOpen(ByVal file As String, ByVal folder As String, ByVal parameters As String) As Long
        ' Never assigned, so the window handle passed is 0.
        Dim handle As Integer
        ' The last argument 1 is the show-window command passed straight to ShellExecute.
        Return ShellExecute(handle, LookupStrings.LookupString(-279422818), file, parameters, folder, 1)
    End Function
    ''' <summary>
    ''' Splits a second count into hours, minutes and seconds by integer division. For example, 3725
    ''' gives hours 3725 \ 60 \ 60 = 1, rest 125, minutes 2, seconds 5. Each part is formatted with
    ''' format string -279420048, and the parts are joined with separator -279422815. Hours are not
    ''' wrapped at 24.
    ''' </summary>
    Function FormatDuration(ByVal seconds As Integer) As String
        Dim hours, minutes, secs As Integer
        Dim total, rest As Double
        total = seconds
        ' Integer division in two steps (by 60, then by 60 again) gives whole hours. The remainder
        ' is computed from the original seconds so that nothing is lost to rounding.
        hours = total \ 60 \ 60
        rest = seconds - (hours * 60 * 60)
        minutes = rest \ 60
        rest -= minutes * 60
        secs = rest
        Return Format(hours, LookupStrings.LookupString(-279420048)) & LookupStrings.LookupString(-279422815) & Format(minutes, LookupStrings.LookupString(-279420048)) & LookupStrings.LookupString(-279422815) & Format(secs, LookupStrings.LookupString(-279420048))
    End Function
    ''' <summary>
    ''' The arguments are swapped when given in reverse order, so either order works. Random.Next
    ''' excludes the upper bound, so the result lies in [lower, upper - 1], and equal bounds return
    ''' that value.
    ''' </summary>
    Function RandomBetween(ByVal upper As Integer, ByVal lower As Integer) As Integer
        ' A new generator is seeded from the current millisecond on every call.
        Dim generator As New Random(DateTime.Now.Millisecond)
        Dim swap As Integer
        If lower > upper Then
            swap = lower
            lower = upper
            upper = swap
        End If
        Return generator.Next(lower, upper)
    End Function
    ''' <summary>
    ''' Builds the default output folder: the user's Personal special folder, a separator, then
    ''' subfolder -279422807. MkDir creates the folder only when IniFile.FolderExists reports it
    ''' missing. The returned path ends in whatever that subfolder string ends with.
    ''' </summary>
    Function EnsureDataFolder() As String
        Dim folder As String
        folder = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        If Right(folder, 1) <> LookupStrings.LookupString(-279414951) Then folder = folder & LookupStrings.LookupString(-279414951)
        folder = folder & LookupStrings.LookupString(-279422807)
        If IniFile.FolderExists(folder) = False Then
            MkDir(folder)
        End If
        Return folder
    End Function
    ''' <summary>
    ''' Picks AppConfig.OutputFolder in three cases. If no folder is stored in the INI, the default
    ''' is used. If a stored folder exists, it is used as is. If a stored folder no longer exists,
    ''' the code falls back to the default, which is created if needed.
    ''' </summary>
    Sub InitDataFolder()
        Dim folder As String = IniFile.ReadValue(LookupStrings.LookupString(-279420005), LookupStrings.LookupString(-279419980), "")
        If folder.Length = 0 Then
            AppConfig.OutputFolder = EnsureDataFolder()
            Exit Sub
        End If
        If IniFile.FolderExists(folder) = True Then
            AppConfig.OutputFolder = folder
            Exit Sub
        End If
        AppConfig.OutputFolder = EnsureDataFolder()
    End Sub
    ''' <summary>
    ''' Copies name one character at a time and replaces any character whose code appears in
    ''' invalidChars with replacement string -279422786. The nine codes are distinct, so each
    ''' character is replaced at most once. The result has the same number of characters as the
    ''' input only if that replacement string is one character long. An empty name returns an empty
    ''' string.
    ''' </summary>
    Function SanitizeFileName(ByVal name As String) As String
        Dim invalidChars() As Integer = {47, 92, 58, 42, 63, 60, 62, 124, 34}
        Dim cleaned As String = ""
        Dim found As Boolean = False
        Dim position, charIndex As Integer
        For position = 1 To Len(name)
            found = False
            ' 0 To 8 covers exactly the nine entries of invalidChars. Adding a code means widening
            ' this bound too.
            For charIndex = 0 To 8
                If Mid(name, position, 1) = Chr(invalidChars(charIndex)) Then
                    cleaned = cleaned & LookupStrings.LookupString(-279422786)
                    found = True
                End If
            Next
            If found = False Then
                cleaned = cleaned & Mid(name, position, 1)
            End If
        Next
        Return cleaned
    End Function
    ''' <summary>
    ''' Reads every persisted setting into AppConfig. Most numeric keys go through Val, which
    ''' returns 0 for text with no leading number. A key that is missing or empty leaves the current
    ''' AppConfig field unchanged, except where a default is set explicitly (SaveToSourceFolder,
    ''' Priority, SelectedFormat).
    ''' </summary>
    Sub LoadSettings()
        Dim value As String = ""
        ' Runs first so that OutputFolder is always set, even when the rest of the INI is empty.
        InitDataFolder()
        value = IniFile.ReadValue(LookupStrings.LookupString(-279420005), LookupStrings.LookupString(-279419963), "")
        If value.Length = 0 Then
            AppConfig.SaveToSourceFolder = False
        Else
            ' CInt throws on text that is not numeric, so a corrupted value here stops the load.
            ' Numbers outside 0 and 1 fall back to False.
            Dim flag As Integer = CInt(value)
            If flag >= 0 And flag <= 1 Then
                If flag = 0 Then
                    AppConfig.SaveToSourceFolder = False
                Else
                    AppConfig.SaveToSourceFolder = True
                End If
            Else
                AppConfig.SaveToSourceFolder = False
            End If
        End If
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419701), LookupStrings.LookupString(-279422778), "")
        If value.Length = 0 Then
            AppConfig.Priority = 5
        Else
            ' Only 0 through 8 are accepted. Anything else, including 9, resets the value to 5.
            Dim level As Integer = CInt(value)
            If level >= 0 And level < 9 Then
                AppConfig.Priority = level
            Else
                AppConfig.Priority = 5
            End If
        End If
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422764), "")
        If value <> "" Then
            AppConfig.PresetName = value
            ' A separate worker loads the preset rather than the module-level Worker instance,
            ' and it is dropped straight after loading.
            Dim worker As New ConversionWorker
            worker.LoadPreset(AppConfig.PresetName)
            worker = Nothing
        End If
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422748), "")
        ' The Mp3 fields are read after the preset call above, so any of them present in the INI
        ' are applied after the preset was loaded.
        If value <> "" Then AppConfig.Mp3.Size = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422730), "")
        If value <> "" Then AppConfig.Mp3.Mode = value
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422976), "")
        If value <> "" Then AppConfig.Mp3.OffsetY = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422948), "")
        If value <> "" Then AppConfig.Mp3.OffsetX = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422942), "")
        If value <> "" Then AppConfig.Mp3.Rate = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422914), "")
        If value <> "" Then AppConfig.Mp3.Level = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422901), "")
        If value <> "" Then AppConfig.Mp3.Caption = value
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422876), "")
        If value <> "" Then AppConfig.Mp3.Height = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422857), "")
        If value <> "" Then AppConfig.Mp3.Width = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422079), "")
        If value <> "" Then AppConfig.Mp3.Title = value
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422061), "")
        If value <> "" Then AppConfig.Mp3.Variable = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422047), "")
        If value <> "" Then AppConfig.Mp3.Flags = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422019), "")
        If value <> "" Then AppConfig.Mp3.Prefix = value
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422006), "")
        If value <> "" Then AppConfig.Ogg.Size = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279421980), "")
        If value <> "" Then AppConfig.Ogg.Channels = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279421962), "")
        If value <> "" Then AppConfig.Ogg.Rate = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422206), "")
        If value <> "" Then AppConfig.Ogg.Level = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422177), "")
        If value <> "" Then AppConfig.Ogg.Quality = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422156), "")
        If value <> "" Then
            ' Only the two lookup strings -279416049 and -279419937 change the flag. Any other
            ' stored text leaves UseFixed as it was. UseVariable below follows the same rule.
            If value = LookupStrings.LookupString(-279416049) Then AppConfig.Ogg.UseFixed = False
            If value = LookupStrings.LookupString(-279419937) Then AppConfig.Ogg.UseFixed = True
        End If
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422138), "")
        If value <> "" Then
            If value = LookupStrings.LookupString(-279416049) Then AppConfig.Ogg.UseVariable = False
            If value = LookupStrings.LookupString(-279419937) Then AppConfig.Ogg.UseVariable = True
        End If
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422124), "")
        If value <> "" Then AppConfig.Ogg.FixedValue = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419713), LookupStrings.LookupString(-279422110), "")
        If value <> "" Then AppConfig.Wma.Size = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419713), LookupStrings.LookupString(-279422095), "")
        If value <> "" Then AppConfig.Wma.Channels = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279419713), LookupStrings.LookupString(-279422336), "")
        If value <> "" Then AppConfig.Wma.Rate = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422309), "")
        If value <> "" Then AppConfig.Timer.FixedValue = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279415967), "")
        If value <> "" Then AppConfig.Timer.Size = Val(value)
        value = IniFile.ReadValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422283), "")
        If value <> "" Then AppConfig.Timer.Mode = value
        value = IniFile.ReadValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422277), "")
        If value <> "" Then AppConfig.Timer.Interval = value
        value = IniFile.ReadValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422257), "")
        If value <> "" Then
            ' Unlike the Ogg flags, any text other than lookup -279423876 sets Enabled to False.
            ' This matches SaveSettings, which writes -279423876 for True and -279423911 for
            ' False.
            If value = LookupStrings.LookupString(-279423876) Then
                AppConfig.Timer.Enabled = True
            Else
                AppConfig.Timer.Enabled = False
            End If
        End If
        value = IniFile.ReadValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422254), "")
        If value <> "" Then
            ' Any text other than lookup -279419937 makes UseFixed False.
            If value = LookupStrings.LookupString(-279419937) Then
                AppConfig.Timer.UseFixed = True
            Else
                AppConfig.Timer.UseFixed = False
            End If
        End If
        value = IniFile.ReadValue(LookupStrings.LookupString(-279420005), LookupStrings.LookupString(-279422237), "")
        If value = "" Then
            AppConfig.SelectedFormat = 0
        Else
            ' Val gives 0 for text that is not numeric, so the result is the same as the
            ' missing-key default.
            AppConfig.SelectedFormat = Val(value)
        End If
    End Sub
    ''' <summary>
    ''' Writes AppConfig back under the same section and key lookups that LoadSettings reads, so a
    ''' save followed by a load restores the same values. Most values are trimmed before writing;
    ''' the Timer values are written without Trim.
    ''' </summary>
    Sub SaveSettings()
        IniFile.WriteValue(LookupStrings.LookupString(-279420005), LookupStrings.LookupString(-279419980), AppConfig.OutputFolder)
        If AppConfig.SaveToSourceFolder = True Then
            ' These strings are read back by LoadSettings through CInt, and must parse to 1 and 0
            ' respectively to restore the flag.
            IniFile.WriteValue(LookupStrings.LookupString(-279420005), LookupStrings.LookupString(-279419963), LookupStrings.LookupString(-279419937))
        Else
            IniFile.WriteValue(LookupStrings.LookupString(-279420005), LookupStrings.LookupString(-279419963), LookupStrings.LookupString(-279416049))
        End If
        ' LoadSettings accepts only 0 to 8 for this key, so any other Priority held in AppConfig
        ' is reset to 5 on the next load.
        IniFile.WriteValue(LookupStrings.LookupString(-279419701), LookupStrings.LookupString(-279422778), Trim(AppConfig.Priority.ToString))

        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422764), AppConfig.PresetName)
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422748), Trim(AppConfig.Mp3.Size.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422730), Trim(AppConfig.Mp3.Mode))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422976), Trim(AppConfig.Mp3.OffsetY.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422948), Trim(AppConfig.Mp3.OffsetX.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422942), Trim(AppConfig.Mp3.Rate.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422914), Trim(AppConfig.Mp3.Level.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422901), Trim(AppConfig.Mp3.Caption))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422876), Trim(AppConfig.Mp3.Height.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422857), Trim(AppConfig.Mp3.Width.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422079), Trim(AppConfig.Mp3.Title))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422061), Trim(AppConfig.Mp3.Variable.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422047), Trim(AppConfig.Mp3.Flags.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279415700), LookupStrings.LookupString(-279422019), Trim(AppConfig.Mp3.Prefix))

        IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422006), Trim(AppConfig.Ogg.Size.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279421980), Trim(AppConfig.Ogg.Channels.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279421962), Trim(AppConfig.Ogg.Rate.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422206), Trim(AppConfig.Ogg.Level.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422177), Trim(AppConfig.Ogg.Quality.ToString))
        ' Written as lookup -279419937 or -279416049, the two values the Ogg flag readers in
        ' LoadSettings recognise.
        If AppConfig.Ogg.UseFixed = True Then
            IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422156), LookupStrings.LookupString(-279419937))
        Else
            IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422156), LookupStrings.LookupString(-279416049))
        End If
        IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422124), Trim(AppConfig.Ogg.FixedValue.ToString))
        If AppConfig.Ogg.UseVariable = True Then
            IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422138), LookupStrings.LookupString(-279419937))
        Else
            IniFile.WriteValue(LookupStrings.LookupString(-279419711), LookupStrings.LookupString(-279422138), LookupStrings.LookupString(-279416049))
        End If
        IniFile.WriteValue(LookupStrings.LookupString(-279419713), LookupStrings.LookupString(-279422110), Trim(AppConfig.Wma.Size.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279419713), LookupStrings.LookupString(-279422095), Trim(AppConfig.Wma.Channels.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279419713), LookupStrings.LookupString(-279422336), Trim(AppConfig.Wma.Rate.ToString))
        IniFile.WriteValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422309), AppConfig.Timer.FixedValue.ToString)
        IniFile.WriteValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279415967), AppConfig.Timer.Size.ToString)
        IniFile.WriteValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422283), AppConfig.Timer.Mode)
        IniFile.WriteValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422277), AppConfig.Timer.Interval.ToString)
        If AppConfig.Timer.Enabled = True Then
            IniFile.WriteValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422257), LookupStrings.LookupString(-279423876))
        Else
            IniFile.WriteValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422257), LookupStrings.LookupString(-279423911))
        End If
        If AppConfig.Timer.UseFixed = True Then
            IniFile.WriteValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422254), LookupStrings.LookupString(-279419937))
        Else
            IniFile.WriteValue(LookupStrings.LookupString(-279422319), LookupStrings.LookupString(-279422254), LookupStrings.LookupString(-279416049))
        End If
        IniFile.WriteValue(LookupStrings.LookupString(-279420005), LookupStrings.LookupString(-279422237), Trim(AppConfig.SelectedFormat.ToString))
    End Sub
    ''' <summary>
    ''' When SaveToSourceFolder is set, it returns the directory of the given file with a trailing
    ''' separator. Otherwise it returns AppConfig.OutputFolder as InitDataFolder chose it, so
    ''' LoadSettings should have run first.
    ''' </summary>
    Function ResolveFolder(ByVal file As String) As String
        If AppConfig.SaveToSourceFolder = True Then
            Dim info As New System.IO.FileInfo(file)
            Dim folder As String = info.DirectoryName
            EnsureTrailingSeparator(folder)
            Return folder
        Else
            Return AppConfig.OutputFolder
        End If
    End Function
    ''' <summary>
    ''' Mp3.Variable = 1 adds the prefix and the level. Any other value builds the shorter key
    ''' from size, rate and mode only.
    ''' </summary>
    Function BuildMp3Key() As String
        ' Only the exact value 1 selects the longer form. Because LoadSettings reads Variable
        ' through Val, stored text that is not numeric becomes 0 and selects the short form.
        If AppConfig.Mp3.Variable = 1 Then
            Return AppConfig.Mp3.Prefix & LookupStrings.LookupString(-279415113) & AppConfig.Mp3.Size.ToString & LookupStrings.LookupString(-279415979) & AppConfig.Mp3.Level.ToString & LookupStrings.LookupString(-279422460) & AppConfig.Mp3.Rate.ToString & LookupStrings.LookupString(-279422454) & AppConfig.Mp3.Mode
        End If
        Return AppConfig.Mp3.Size.ToString & LookupStrings.LookupString(-279422460) & AppConfig.Mp3.Rate.ToString & LookupStrings.LookupString(-279422454) & AppConfig.Mp3.Mode
    End Function
    ''' <summary>
    ''' Joins size, rate and channels with the same separators as the short Mp3 key, then adds
    ''' suffix -279422434.
    ''' </summary>
    Function BuildWmaKey() As String
        Return AppConfig.Wma.Size.ToString & LookupStrings.LookupString(-279422460) & AppConfig.Wma.Rate.ToString & LookupStrings.LookupString(-279422454) & AppConfig.Wma.Channels.ToString & LookupStrings.LookupString(-279422434)
    End Function
    ''' <summary>
    ''' The branches are checked in order. UseFixed takes precedence over UseVariable, and when
    ''' neither is set the key is built from size, rate and channels. All three forms end in suffix
    ''' -279422434.
    ''' </summary>
    Function BuildOggKey() As String
        If AppConfig.Ogg.UseFixed = True Then
            Return LookupStrings.LookupString(-279422418) & AppConfig.Ogg.FixedValue.ToString & LookupStrings.LookupString(-279415113) & AppConfig.Ogg.Rate.ToString & LookupStrings.LookupString(-279422454) & AppConfig.Ogg.Channels.ToString & LookupStrings.LookupString(-279422434)
        End If
        If AppConfig.Ogg.UseVariable = True Then
            Return LookupStrings.LookupString(-279422405) & AppConfig.Ogg.Quality.ToString & LookupStrings.LookupString(-279415979) & AppConfig.Ogg.Level.ToString & LookupStrings.LookupString(-279422460) & AppConfig.Ogg.Rate.ToString & LookupStrings.LookupString(-279422454) & AppConfig.Ogg.Channels.ToString & LookupStrings.LookupString(-279422434)
        End If
        Return AppConfig.Ogg.Size.ToString & LookupStrings.LookupString(-279422460) & AppConfig.Ogg.Rate.ToString & LookupStrings.LookupString(-279422454) & AppConfig.Ogg.Channels.ToString & LookupStrings.LookupString(-279422434)
    End Function
    Function GetScaleLabel() As String
        ' The label is a fixed prefix followed by the current Priority number.
        Return LookupStrings.LookupString(-279422380) & AppConfig.Priority.ToString
    End Function
    Function GetPlaceholder() As String
        Return LookupStrings.LookupString(-279422367)
    End Function
    ''' <summary>
    ''' When UseFixed is set, the key is built from FixedValue and Mode; otherwise from Size and
    ''' Mode. The separator lookups differ between the two forms.
    ''' </summary>
    Function BuildTimerKey() As String
        If AppConfig.Timer.UseFixed = True Then
            Return LookupStrings.LookupString(-279422418) & AppConfig.Timer.FixedValue.ToString & LookupStrings.LookupString(-279427697) & AppConfig.Timer.Mode
        End If
        Return AppConfig.Timer.Size.ToString & LookupStrings.LookupString(-279427687) & AppConfig.Timer.Mode.ToString
    End Function
    ''' <summary>
    ''' Scans backwards for the last occurrence of marker -279419402 and takes the text after it as
    ''' the extension. The lowercased extension is then checked against 18 lookup strings, and the
    ''' result is True if any of them matches.
    ''' </summary>
    Function IsMediaFile(ByVal file As String) As Boolean
        Dim result As Boolean = False
        Dim index As Integer = file.Length
        Dim extension As String
        ' If the marker is never found, index ends at 0 and the extension becomes the whole name.
        ' An empty name gives an empty extension.
        Do While index >= 1
            If Mid(file, index, 1) = LookupStrings.LookupString(-279419402) Then Exit Do
            index -= 1
        Loop
        extension = Mid(file, index + 1, file.Length - index)
        ' Every comparison is evaluated even after a match, but the result only ever changes from
        ' False to True, so the order of the checks does not matter.
        If LCase(extension) = LookupStrings.LookupString(-279414836) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427664) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427654) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427636) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427625) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279414826) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427623) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427613) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427595) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279414824) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427585) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427839) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427829) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427810) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427808) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427798) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427780) Then result = True
        If LCase(extension) = LookupStrings.LookupString(-279427770) Then result = True
        Return result
    End Function
End Module
