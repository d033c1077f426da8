Imports Misario.Utility.Data

Public Class INIHelpersTests
    ' A bare file name: INIHelpers and the kernel32 stand-in resolve it the same way for reads
    ' and writes, whether or not a Misario.INI lies beside the library.
    Private ReadOnly _File As String = "UtilityTest" & Guid.NewGuid.ToString("N") & ".ini"

    <Fact>
    Public Sub WritesAndReadsBackValues()
        Try
            Assert.True(INIHelpers.SetPrivateProfileString("WebServiceUri", "http://127.0.0.1:1/x.asmx", _File, "Updates"))
            Assert.True(INIHelpers.SetPrivateProfileString("SYS", "/tmp/sys", _File, "Environment"))
            Assert.True(INIHelpers.SetPrivateProfileString("WebServiceUri", "http://127.0.0.1:2/y.asmx", _File, "Updates"))

            Assert.Equal("http://127.0.0.1:2/y.asmx", INIHelpers.GetPrivateProfileString("webserviceuri", _File, "UPDATES", "none"))
            Assert.Equal("/tmp/sys", INIHelpers.GetPrivateProfileString("SYS", _File, "Environment", "none"))
            Assert.Equal("none", INIHelpers.GetPrivateProfileString("Missing", _File, "Environment", "none"))
            Assert.Equal("", INIHelpers.GetPrivateProfileString("", _File, "Environment", "none"))
        Finally
            For Each sDir As String In {Path.GetDirectoryName(GetType(INIHelpers).Assembly.Location), Environment.CurrentDirectory}
                File.Delete(Path.Combine(sDir, _File))
            Next
        End Try
    End Sub
End Class
