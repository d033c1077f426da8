Imports Misario.Updates

Namespace Updates

    ''' <summary>Globals' signed state files and the web-call queue's store and replay.</summary>
    <Collection("Updates")>
    Public Class SignedFilesAndQueueTests

        Private ReadOnly _F As UpdatesFixture

        Public Sub New(fixture As UpdatesFixture)
            _F = fixture
            _F.Enroll()
        End Sub

        <Fact>
        Public Sub SignedFileReadsBackOnlyUntouched()
            Dim sFile As String = Path.Combine(Globals.IniSettings.LocalDataPath, "signed-test.xml")
            Dim item As New DownloadHistoryItem With {.UpdateName = "Charting", .FileSize = 42}
            Assert.True(Globals.SaveSignedObjectToFile(item, sFile))
            Assert.Equal(42, Globals.GetSignedObjectFromFile(Of DownloadHistoryItem)(sFile).FileSize)

            File.WriteAllText(sFile, File.ReadAllText(sFile).Replace("FileSize=""42""", "FileSize=""43"""))
            Assert.Null(Globals.GetSignedObjectFromFile(Of DownloadHistoryItem)(sFile))
            Assert.True(File.Exists(sFile))

            File.WriteAllText(sFile, "<DownloadHistoryItem")
            Assert.Null(Globals.GetSignedObjectFromFile(Of DownloadHistoryItem)(sFile))
            Assert.False(File.Exists(sFile))
        End Sub

        <Fact>
        Public Sub QueuedCallIsReplayedByTheNextComputerDataRefresh()
            Dim sQueue As String = Globals.IniSettings.WebServiceCallQueuePath
            Dim sReceived As String = Path.Combine(_F.Service.DataDir, "received", "AddProductUpdateDownload.txt")
            _F.Service.Stop()
            Try
                Assert.False(WebSvcQueue.AddCall("AddProductUpdateDownload", New Object() {UpdatesFixture.CustomerID, "queued-update"}))
            Finally
                _F.Service.Start()
            End Try
            Assert.Single(Directory.GetFiles(sQueue, "AddProductUpdateDownload_*.xml"))
            Assert.False(File.Exists(sReceived) AndAlso File.ReadAllText(sReceived).Contains("queued-update"))

            ' The computer-data refresh that the program schedules replays the queue first.
            _F.Manager.RefreshComputerData()
            Assert.Empty(Directory.GetFiles(sQueue, "AddProductUpdateDownload_*.xml"))
            Assert.Contains("queued-update", File.ReadAllText(sReceived))
        End Sub

    End Class

End Namespace
