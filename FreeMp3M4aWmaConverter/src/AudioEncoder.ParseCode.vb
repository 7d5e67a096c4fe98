Partial Public NotInheritable Class AudioEncoder

    ''' <summary>
    ''' AudioEncoder's name for aviDemuxer.ToFourCC.
    ''' </summary>
    Private Shared Function ParseCode(ByVal code As String) As Integer
        Return aviDemuxer.ToFourCC(code)
    End Function

End Class
