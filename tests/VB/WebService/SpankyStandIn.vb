Namespace WebService

    ''' <summary>
    ''' Runs the update service's stand-in (stubs/SpankyService) on a free loopback port, on a copy
    ''' of its data files. Stop and Start again keep the port and the data, as when the service is
    ''' down for a while.
    ''' </summary>
    Public NotInheritable Class SpankyStandIn
        Implements IDisposable

        Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "spanky-" & Guid.NewGuid().ToString("N"))
        Public Property Url As String
        Private _Process As System.Diagnostics.Process

        Public Sub New()
            Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do Until Directory.Exists(Path.Combine(dir.FullName, "stubs", "SpankyService", "data"))
                dir = dir.Parent
            Loop
            Dim source As String = Path.Combine(dir.FullName, "stubs", "SpankyService", "data")
            For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
                Dim target As String = Path.Combine(DataDir, file.Substring(source.Length + 1))
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                IO.File.Copy(file, target)
            Next
            Start()
        End Sub

        Public Sub Start()
            Dim port As String = If(Url Is Nothing, "0", New Uri(Url).Port.ToString())
            Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SpankyService.exe")
            Dim psi As New System.Diagnostics.ProcessStartInfo("mono", """" & exe & """ " & port & " """ & DataDir & """") With {
                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
            _Process = System.Diagnostics.Process.Start(psi)
            Url = _Process.StandardOutput.ReadLine()
            If Url Is Nothing Then Throw New InvalidOperationException("The SpankyService stand-in did not start.")
        End Sub

        Public Sub [Stop]()
            If _Process Is Nothing Then Return
            _Process.StandardInput.Close()
            If Not _Process.WaitForExit(10000) Then _Process.Kill()
            _Process = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
            Try
                Directory.Delete(DataDir, True)
            Catch ex As IOException
            End Try
        End Sub

    End Class

End Namespace
