Imports Misario.Updates
Imports Misario.Utility.Crypto

Namespace Updates

    ''' <summary>
    ''' One run of the update library: the service's stand-in on loopback, a Misario.INI beside
    ''' Misario.Utility.dll naming a temporary SYS and working folder and the stand-in (the cache asks
    ''' the service again after a second), and one UpdateManager over them (Globals are process-wide, so every test of the collection shares it).
    ''' </summary>
    Public NotInheritable Class UpdatesFixture
        Implements IDisposable

        Public Const CustomerID As String = "3f2504e0-4f89-41d3-9a0c-0305e82c3301"
        Public Const Password As String = "Lakeside-7Q4v9"
        Public ReadOnly Service As New WebService.SpankyStandIn
        Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "updates-" & Guid.NewGuid().ToString("N"))
        Public ReadOnly IniPath As String = Path.Combine(Path.GetDirectoryName(GetType(DPDat).Assembly.Location), "Misario.INI")
        Public ReadOnly Manager As UpdateManager

        Public Sub New()
            Directory.CreateDirectory(Path.Combine(Root, "sys"))
            File.WriteAllText(IniPath, "[Environment]" & vbLf & "SYS=" & Path.Combine(Root, "sys") & vbLf & "working=" & Path.Combine(Root, "working") & vbLf &
                              "[Updates]" & vbLf & "WebServiceUri=" & Service.Url & vbLf & "CacheMinimumLifetimeMinutes=0.02" & vbLf)
            Manager = New UpdateManager()
        End Sub

        ''' <summary>Writes the stand-in's enrolled customer into DP.DAT, as the wizard does.</summary>
        Public Sub Enroll()
            SetEnrollment(CustomerID, Password)
        End Sub

        Public Sub SetEnrollment(sCustomerID As String, sPassword As String)
            Dim dat As New DPDat
            dat.Decrypt()
            dat.CustomerID = sCustomerID
            dat.SetPropertyValue("WebSvcPassword", sPassword)
            dat.Encrypt()
            Globals.RefreshDPDatIfNeeded(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Manager.Stop()
            Service.Dispose()
            File.Delete(IniPath)
        End Sub

    End Class

    <CollectionDefinition("Updates")>
    Public Class UpdatesCollection
        Implements ICollectionFixture(Of UpdatesFixture)
    End Class

End Namespace
