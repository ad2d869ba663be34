Namespace CFS
Partial Friend Class Section
    ''' <summary>
    ''' Loads the section from a section file, or from a library given as "library|section".
    ''' False with strMsg on a bad file.
    ''' </summary>
    Public Function Load(ByVal strFileName As String, ByRef strMsg As String) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
