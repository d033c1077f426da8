' Stand-in for a product's update installer (a Windows setup program the update service hands out).
' Started by UpdateManager.InstallUpdate, it records that it ran with one line, "<its file name>
' <tab> <time>", appended to installed.log in its own folder (the updates folder), and exits with 0.
' While a file "<its file name>.hold" lies beside it, it waits first, as a setup program that hangs.
' Installer.vbproj signs it with a test certificate and puts it in the update-service stand-in's
' files as the update files of its data.

Public Module Program

    Public Function Main() As Integer
        Dim exe As String = Reflection.Assembly.GetEntryAssembly().Location
        While IO.File.Exists(exe & ".hold")
            Threading.Thread.Sleep(200)
        End While
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(exe), "installed.log"),
                              IO.Path.GetFileName(exe) & vbTab & Date.Now.ToString("o") & Environment.NewLine)
        Return 0
    End Function

End Module
