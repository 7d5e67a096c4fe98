Partial Public NotInheritable Class ArgumentHolder

    ''' <summary>
    ''' Gets and sets _filename as given; Nothing and empty strings are stored unchanged.
    ''' </summary>
    Public Property Filename() As String
        Get
            Return _filename
        End Get
        Set(ByVal value As String)
            _filename = value
        End Set
    End Property

End Class
