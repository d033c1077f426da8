Namespace Global.Misario.Web.Services

    ''' <summary>
    ''' Creates and closes the clients of the update service. The caller names the service's
    ''' address (and the HTTP proxy to go through, if any); nothing here names an address.
    ''' </summary>
    Public NotInheritable Class WebSvcHelpers

        Private Sub New()
        End Sub

        Public Shared Function GetSpankyWebSvc(ByVal uri As String) As SpankyWebSvc.srvSpanky
            Dim svc As New SpankyWebSvc.srvSpanky()
            svc.Url = uri
            Return svc
        End Function

        Public Shared Function GetSpankyWebSvc(ByVal uri As String, ByVal proxyServer As String, ByVal proxyPort As Integer) As SpankyWebSvc.srvSpanky
            Dim svc As SpankyWebSvc.srvSpanky = GetSpankyWebSvc(uri)
            svc.Proxy = New System.Net.WebProxy(proxyServer, proxyPort)
            Return svc
        End Function

        Public Shared Function GetSpankyWebSvc(ByVal uri As String, ByVal proxyServer As String, ByVal proxyPort As Integer,
                                               ByVal cred As System.Net.NetworkCredential) As SpankyWebSvc.srvSpanky
            Dim svc As SpankyWebSvc.srvSpanky = GetSpankyWebSvc(uri, proxyServer, proxyPort)
            svc.Proxy.Credentials = cred
            Return svc
        End Function

        Public Shared Sub CloseSpankyWebSvc(ByVal svc As SpankyWebSvc.srvSpanky)
            If svc IsNot Nothing Then svc.Dispose()
        End Sub

    End Class

End Namespace
