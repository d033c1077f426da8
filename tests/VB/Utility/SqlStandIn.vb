Namespace Utility

    ''' <summary>
    ''' Runs the SQL Server stand-in (stubs/SqlServer) on a free loopback port over a temporary
    ''' folder; Server is its "127.0.0.1,port".
    ''' </summary>
    Public NotInheritable Class SqlStandIn
        Implements IDisposable

        Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "sql-" & Guid.NewGuid().ToString("N"))
        Public ReadOnly Server As String
        Private ReadOnly _Process As System.Diagnostics.Process

        Public Sub New()
            Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServerStandIn.exe")
            _Process = System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("mono", """" & exe & """ 0 """ & DataDir & """") With {
                .UseShellExecute = False, .RedirectStandardOutput = True})
            Server = _Process.StandardOutput.ReadLine().Split(" "c)(2)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Process.Kill()
            _Process.WaitForExit()
            Directory.Delete(DataDir, True)
        End Sub

    End Class

End Namespace
