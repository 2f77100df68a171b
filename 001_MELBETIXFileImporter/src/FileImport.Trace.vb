Partial Public Class FileImport

    ''' <summary>
    ''' Writes a trace line of the HTTP and proxy calls to the service's log.
    ''' </summary>
    Private Shared Sub LogToFile(ByVal strMessage As String)
        Dim objLogger As New Logger
        objLogger.LogError(-1, strMessage)
    End Sub

End Class
