Imports FreeMp3M4aWmaConverter

''' <summary>
''' The settings file: IniFile, LoadPreset, the output folder, and loading at start and saving on
''' close.
''' </summary>
Public Class SettingsTests

    Public Sub New()
        IniFile.SettingsFile = Path.Combine(TestMedia.Folder(), Guid.NewGuid().ToString("N") & ".ini")
    End Sub

    <Fact>
    Public Sub IniFileReadsWritesAndReplacesValues()
        Assert.Equal("none", IniFile.ReadValue("Main", "Folder", "none"))
        IniFile.WriteValue("Main", "Folder", "/music")
        IniFile.WriteValue("Wma", "Rate", "44100")
        IniFile.WriteValue("Main", "Format", "1")
        IniFile.WriteValue("main", "folder", "/other")
        Assert.Equal("/other", IniFile.ReadValue("Main", "Folder", ""))
        Assert.Equal("1", IniFile.ReadValue("Main", "Format", ""))
        Assert.Equal("44100", IniFile.LireINI("Wma", "Rate", IniFile.SettingsFile))
        Assert.Equal("none", IniFile.ReadValue("Main", "Rate", "none"))
        Assert.Equal("none", IniFile.ReadValue("Ogg", "Rate", "none"))
        Assert.Equal(4, File.ReadAllLines(IniFile.SettingsFile).Length - 1)
    End Sub

    <Fact>
    Public Sub LoadPresetFillsTheMp3SettingsFromItsSection()
        File.WriteAllLines(IniFile.SettingsFile, {"[Other]", "Size=64", "[Studio]", "Size=256", "Mode=Mono", "Variable=1"})
        AppConfig.Mp3.Size = 128
        AppConfig.Mp3.Rate = 44100
        Call New ConversionWorker().LoadPreset("Studio")
        Assert.Equal("256|Mono|1|44100", String.Join("|", AppConfig.Mp3.Size, AppConfig.Mp3.Mode, AppConfig.Mp3.Variable, AppConfig.Mp3.Rate))
    End Sub

    ''' <summary>
    ''' The saved folder is used while it exists; once it is gone the default folder is. The section
    ''' and key names are hidden strings, empty under the LookupStrings stand-in.
    ''' </summary>
    <Fact>
    Public Sub OutputFolderFallsBackToTheDefaultWhenTheSavedOneIsGone()
        Dim saved As String = Directory.CreateDirectory(Path.Combine(TestMedia.Folder(), "saved")).FullName
        IniFile.WriteValue("", "", saved)
        SkinModule.InitDataFolder()
        Assert.Equal(saved, AppConfig.OutputFolder)
        Directory.Delete(saved)
        SkinModule.InitDataFolder()
        Assert.Equal(SkinModule.EnsureDataFolder(), AppConfig.OutputFolder)
    End Sub

    <Fact>
    Public Sub FirstStartSetsTheDefaultFolderAndCloseSavesForTheNextStart()
        AppConfig.OutputFolder = String.Empty
        Dim window As mainfrm = FreeMp3M4aWmaConverter.My.MyProject.Forms.mainfrm
        window.Show()
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), AppConfig.OutputFolder)
        window.FormatComboBox.SelectedIndex = 1
        window.Close()
        Assert.True(File.Exists(IniFile.SettingsFile))
        AppConfig.SelectedFormat = 0
        window = FreeMp3M4aWmaConverter.My.MyProject.Forms.mainfrm
        window.Show()
        Assert.Equal(1, window.FormatComboBox.SelectedIndex)
        window.Close()
    End Sub

End Class
