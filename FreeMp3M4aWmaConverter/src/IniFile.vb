Imports System.IO

''' <summary>
''' Reads and writes INI files: [section] lines, each followed by key=value lines. Section and key
''' names match without regard to case; a missing file, section or key gives the default.
''' </summary>
Module IniFile

    ''' <summary>
    ''' The program's settings file, beside the program.
    ''' </summary>
    Friend SettingsFile As String = Path.ChangeExtension(Application.ExecutablePath, ".ini")

    Function ReadValue(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Return LireINI(section, key, SettingsFile, defaultValue)
    End Function

    Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As New List(Of String)
        If File.Exists(SettingsFile) Then lines.AddRange(File.ReadAllLines(SettingsFile))
        Dim sectionLine As Integer = FindSection(lines, section)
        If sectionLine < 0 Then
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        Else
            Dim keyLine As Integer = FindKey(lines, sectionLine, key)
            If keyLine < 0 Then
                ' The new key goes after the section's last entry, before any blank lines.
                Dim insertAt As Integer = sectionLine + 1
                Do While insertAt < lines.Count AndAlso Not lines(insertAt).Trim().StartsWith("[")
                    insertAt += 1
                Loop
                Do While insertAt > sectionLine + 1 AndAlso lines(insertAt - 1).Trim() = ""
                    insertAt -= 1
                Loop
                lines.Insert(insertAt, key & "=" & value)
            Else
                lines(keyLine) = key & "=" & value
            End If
        End If
        File.WriteAllLines(SettingsFile, lines.ToArray())
    End Sub

    Function FolderExists(ByVal folder As String) As Boolean
        Return Directory.Exists(folder)
    End Function

    ''' <summary>
    ''' Reads one value of the INI file fichier.
    ''' </summary>
    Function LireINI(ByVal section As String, ByVal key As String, ByVal fichier As String, Optional ByVal defaultValue As String = "") As String
        If Not File.Exists(fichier) Then Return defaultValue
        Dim lines As New List(Of String)(File.ReadAllLines(fichier))
        Dim keyLine As Integer = FindKey(lines, FindSection(lines, section), key)
        If keyLine < 0 Then Return defaultValue
        Return lines(keyLine).Substring(lines(keyLine).IndexOf("="c) + 1).Trim()
    End Function

    Private Function FindSection(ByVal lines As List(Of String), ByVal section As String) As Integer
        For index As Integer = 0 To lines.Count - 1
            If String.Equals(lines(index).Trim(), "[" & section & "]", StringComparison.OrdinalIgnoreCase) Then Return index
        Next
        Return -1
    End Function

    Private Function FindKey(ByVal lines As List(Of String), ByVal sectionLine As Integer, ByVal key As String) As Integer
        If sectionLine < 0 Then Return -1
        For index As Integer = sectionLine + 1 To lines.Count - 1
            Dim line As String = lines(index).Trim()
            If line.StartsWith("[") Then Exit For
            Dim equals As Integer = line.IndexOf("="c)
            If equals >= 0 AndAlso String.Equals(line.Substring(0, equals).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return index
        Next
        Return -1
    End Function

End Module
