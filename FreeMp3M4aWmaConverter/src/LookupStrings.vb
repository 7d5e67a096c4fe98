''' <summary>
''' Stand-in: the program keeps its own strings hidden behind LookupString(number). They are not
''' decoded here, so every number gives empty text.
''' </summary>
Public NotInheritable Class LookupStrings

    Public Shared Function LookupString(ByVal number As Integer) As String
        Return String.Empty
    End Function

End Class
