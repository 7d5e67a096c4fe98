''' <summary>
''' The tag editor's texts.
''' </summary>
Friend NotInheritable Class ResourceText

    ''' <summary>
    ''' Supplies fixed English captions as compile-time constants: seven field labels, three button
    ''' captions and the window title. Being Friend, they are visible only inside this assembly, and
    ''' the class is NotInheritable, so it cannot be subclassed.
    ''' </summary>
    Friend Const TAGfrm_Label1_Text As String = "Artist:"
    Friend Const TAGfrm_Label2_Text As String = "Album:"
    Friend Const TAGfrm_Label3_Text As String = "Title:"
    Friend Const TAGfrm_Label4_Text As String = "Genre:"
    Friend Const TAGfrm_Label5_Text As String = "Track:"
    Friend Const TAGfrm_Label6_Text As String = "Year:"
    Friend Const TAGfrm_Label7_Text As String = "Comment:"
    Friend Const TAGfrm_Button1_Text As String = "OK"
    Friend Const TAGfrm_Button2_Text As String = "Cancel"
    Friend Const TAGfrm_Button3_Text As String = "OK to All"
    Friend Const TAGfrm_Text As String = "Edit tag"

End Class
