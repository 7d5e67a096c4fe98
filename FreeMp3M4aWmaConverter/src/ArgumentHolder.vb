' Constructor assigns Filename only for a non-empty path; _Data(7) holds eight objects.
Partial Public NotInheritable Class ArgumentHolder

    Private _filename As String
    Private _streaming As Boolean
    Private _Data(7) As Object

    Public Sub New(Optional ByVal inputfile As String = "")
        If inputfile <> String.Empty Then
            Me.Filename = inputfile
        End If
    End Sub

End Class
