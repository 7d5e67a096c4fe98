''' <summary>
''' Loads the interface text for one language from a file in the "language" folder beside the
''' executable, and stores each string in a public module-level variable that the forms read.
''' LoadLangue builds the file path from the startup folder and the given name. It then reads each
''' entry by section and numeric key through LireINI and overwrites the matching LNG_ variable.
''' These String fields start as Nothing, so LoadLangue must run before any form reads them. Calling
''' it again with another name reassigns every LNG_ field from the new file.
''' </summary>
Module langue
    ''' <summary>
    ''' Computed once when the module is first used. The trailing backslash lets a bare file name be
    ''' appended directly, so a name "x" resolves to StartupPath\language\x.
    ''' </summary>
    Private directory As String = Application.StartupPath & "\language\"

    ''' <summary>
    ''' These three values come from the "script info" section rather than from a numbered text
    ''' section.
    ''' </summary>
    Public LNG_Translator As String
    Public LNG_flag As String
    Public LNG_version As String
    ' Main
    Public LNG_MAIN_1 As String
    ''' <summary>
    ''' Each LNG_MAIN_n is filled from key "n" of section "main", so the field suffix and the key
    ''' number must stay in step (1 through 33).
    ''' </summary>
    Public LNG_MAIN_2 As String
    Public LNG_MAIN_3 As String
    Public LNG_MAIN_4 As String
    Public LNG_MAIN_5 As String
    Public LNG_MAIN_6 As String
    Public LNG_MAIN_7 As String
    Public LNG_MAIN_8 As String
    Public LNG_MAIN_9 As String
    Public LNG_MAIN_10 As String
    Public LNG_MAIN_11 As String
    Public LNG_MAIN_12 As String
    Public LNG_MAIN_13 As String
    Public LNG_MAIN_14 As String
    Public LNG_MAIN_15 As String
    Public LNG_MAIN_16 As String
    Public LNG_MAIN_17 As String
    Public LNG_MAIN_18 As String
    Public LNG_MAIN_19 As String
    Public LNG_MAIN_20 As String
    Public LNG_MAIN_21 As String
    Public LNG_MAIN_22 As String
    Public LNG_MAIN_23 As String
    Public LNG_MAIN_24 As String
    Public LNG_MAIN_25 As String
    Public LNG_MAIN_26 As String
    Public LNG_MAIN_27 As String
    Public LNG_MAIN_28 As String
    Public LNG_MAIN_29 As String
    Public LNG_MAIN_30 As String
    Public LNG_MAIN_31 As String
    Public LNG_MAIN_32 As String
    Public LNG_MAIN_33 As String
    ' About
    Public LNG_ABOUT_1 As String
    ''' <summary>
    ''' Filled from keys "1" to "6" of section "about".
    ''' </summary>
    Public LNG_ABOUT_2 As String
    Public LNG_ABOUT_3 As String
    Public LNG_ABOUT_4 As String
    Public LNG_ABOUT_5 As String
    Public LNG_ABOUT_6 As String
    ' Adder
    Public LNG_ADDER_1 As String
    ''' <summary>
    ''' Filled from keys "1" to "3" of section "Adder".
    ''' </summary>
    Public LNG_ADDER_2 As String
    Public LNG_ADDER_3 As String
    ' Adder Directory
    Public LNG_Adderdirectory_1 As String
    ' New Version
    Public LNG_NEWVERSION_1 As String
    ''' <summary>
    ''' Filled from section "New Version", whose name contains a space and is passed exactly as
    ''' written.
    ''' </summary>
    Public LNG_NEWVERSION_2 As String
    Public LNG_NEWVERSION_3 As String
    ' Select Track
    Public LNG_selecttrack_1 As String
    ''' <summary>
    ''' Filled from keys "1" to "3" of section "selecttrack".
    ''' </summary>
    Public LNG_selecttrack_2 As String
    Public LNG_selecttrack_3 As String
    ' Tag Editor
    Public LNG_TAGEDITOR_1 As String
    ''' <summary>
    ''' Filled from keys "1" to "11" of section "Tag Editor".
    ''' </summary>
    Public LNG_TAGEDITOR_2 As String
    Public LNG_TAGEDITOR_3 As String
    Public LNG_TAGEDITOR_4 As String
    Public LNG_TAGEDITOR_5 As String
    Public LNG_TAGEDITOR_6 As String
    Public LNG_TAGEDITOR_7 As String
    Public LNG_TAGEDITOR_8 As String
    Public LNG_TAGEDITOR_9 As String
    Public LNG_TAGEDITOR_10 As String
    Public LNG_TAGEDITOR_11 As String
    ' Context
    Public LNG_CONTEXT_1 As String


    ''' <summary>
    ''' Adding a new string needs three matching changes: a field above, an assignment here, and a
    ''' key under the same section in each language file.
    ''' </summary>
    Public Sub LoadLangue(ByVal langueName As String)
        ' langueName is appended unchanged, so it must include any extension the file has. No
        ' existence check is made before the reads below.
        Dim ficFini As String = directory & langueName

        ' Every call below passes the same path, so each one reads one section and key from that
        ' file independently of the others.
        LNG_Translator = LireINI("script info", "Translator", ficFini)
        LNG_flag = LireINI("script info", "flag", ficFini)
        LNG_version = LireINI("script info", "version", ficFini)
        ' Main
        LNG_MAIN_1 = LireINI("main", "1", ficFini)
        ' The keys are numeric strings, so LNG_MAIN_15, for example, reads key "15" of "main".
        LNG_MAIN_2 = LireINI("main", "2", ficFini)
        LNG_MAIN_3 = LireINI("main", "3", ficFini)
        LNG_MAIN_4 = LireINI("main", "4", ficFini)
        LNG_MAIN_5 = LireINI("main", "5", ficFini)
        LNG_MAIN_6 = LireINI("main", "6", ficFini)
        LNG_MAIN_7 = LireINI("main", "7", ficFini)
        LNG_MAIN_8 = LireINI("main", "8", ficFini)
        LNG_MAIN_9 = LireINI("main", "9", ficFini)
        LNG_MAIN_10 = LireINI("main", "10", ficFini)
        LNG_MAIN_11 = LireINI("main", "11", ficFini)
        LNG_MAIN_12 = LireINI("main", "12", ficFini)
        LNG_MAIN_13 = LireINI("main", "13", ficFini)
        LNG_MAIN_14 = LireINI("main", "14", ficFini)
        LNG_MAIN_15 = LireINI("main", "15", ficFini)
        LNG_MAIN_16 = LireINI("main", "16", ficFini)
        LNG_MAIN_17 = LireINI("main", "17", ficFini)
        LNG_MAIN_18 = LireINI("main", "18", ficFini)
        LNG_MAIN_19 = LireINI("main", "19", ficFini)
        LNG_MAIN_20 = LireINI("main", "20", ficFini)
        LNG_MAIN_21 = LireINI("main", "21", ficFini)
        LNG_MAIN_22 = LireINI("main", "22", ficFini)
        LNG_MAIN_23 = LireINI("main", "23", ficFini)
        LNG_MAIN_24 = LireINI("main", "24", ficFini)
        LNG_MAIN_25 = LireINI("main", "25", ficFini)
        LNG_MAIN_26 = LireINI("main", "26", ficFini)
        LNG_MAIN_27 = LireINI("main", "27", ficFini)
        LNG_MAIN_28 = LireINI("main", "28", ficFini)
        LNG_MAIN_29 = LireINI("main", "29", ficFini)
        LNG_MAIN_30 = LireINI("main", "30", ficFini)
        LNG_MAIN_31 = LireINI("main", "31", ficFini)
        LNG_MAIN_32 = LireINI("main", "32", ficFini)
        LNG_MAIN_33 = LireINI("main", "33", ficFini)
        ' about
        LNG_ABOUT_1 = LireINI("about", "1", ficFini)
        ' The section names are literal and vary in case ("about" here, "Adder" and "Tag Editor"
        ' below), so they must be written exactly as they appear in the files.
        LNG_ABOUT_2 = LireINI("about", "2", ficFini)
        LNG_ABOUT_3 = LireINI("about", "3", ficFini)
        LNG_ABOUT_4 = LireINI("about", "4", ficFini)
        LNG_ABOUT_5 = LireINI("about", "5", ficFini)
        LNG_ABOUT_6 = LireINI("about", "6", ficFini)
        ' Adder
        LNG_ADDER_1 = LireINI("Adder", "1", ficFini)
        LNG_ADDER_2 = LireINI("Adder", "2", ficFini)
        LNG_ADDER_3 = LireINI("Adder", "3", ficFini)
        'Adder directory
        LNG_Adderdirectory_1 = LireINI("Adder directory", "1", ficFini)
        ' New Version
        LNG_NEWVERSION_1 = LireINI("New Version", "1", ficFini)
        ' The space in "New Version" is part of the section name passed to LireINI.
        LNG_NEWVERSION_2 = LireINI("New Version", "2", ficFini)
        LNG_NEWVERSION_3 = LireINI("New Version", "3", ficFini)
        ' Select Track
        LNG_selecttrack_1 = LireINI("selecttrack", "1", ficFini)
        LNG_selecttrack_2 = LireINI("selecttrack", "2", ficFini)
        LNG_selecttrack_3 = LireINI("selecttrack", "3", ficFini)
        ' Tag Editor
        LNG_TAGEDITOR_1 = LireINI("Tag Editor", "1", ficFini)
        ' This section has the most entries after "main", with keys "1" through "11".
        LNG_TAGEDITOR_2 = LireINI("Tag Editor", "2", ficFini)
        LNG_TAGEDITOR_3 = LireINI("Tag Editor", "3", ficFini)
        LNG_TAGEDITOR_4 = LireINI("Tag Editor", "4", ficFini)
        LNG_TAGEDITOR_5 = LireINI("Tag Editor", "5", ficFini)
        LNG_TAGEDITOR_6 = LireINI("Tag Editor", "6", ficFini)
        LNG_TAGEDITOR_7 = LireINI("Tag Editor", "7", ficFini)
        LNG_TAGEDITOR_8 = LireINI("Tag Editor", "8", ficFini)
        LNG_TAGEDITOR_9 = LireINI("Tag Editor", "9", ficFini)
        LNG_TAGEDITOR_10 = LireINI("Tag Editor", "10", ficFini)
        LNG_TAGEDITOR_11 = LireINI("Tag Editor", "11", ficFini)
        'context
        LNG_CONTEXT_1 = LireINI("Context", "1", ficFini)
    End Sub
End Module
