' Stand-in for the host's RServCommon library, which is not to be had here: the result of one call
' to the R server.
Namespace RServCommon
    Public Class RCallResult
        Public Succeeded As Boolean
        ''' <summary>Lines that R wrote to its standard output.</summary>
        Public Result As New List(Of String)
        ''' <summary>Lines that R wrote to its standard error, its error messages among them.</summary>
        Public Err As New List(Of String)
    End Class
End Namespace
