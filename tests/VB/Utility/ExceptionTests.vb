Imports System.Xml
Imports Misario.Utility.Exceptions

Public Class ExceptionTests

    <Fact>
    Public Sub HandledErrorsAreLoggedToTheDatedFile()
        Dim sDir As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        Dim logger As New FileExceptionLogger(Path.Combine(sDir, "[[yyyyMM]]", "Log[[yyyyMMdd]].csv"), FileExceptionLogger.enumFileFormat.Xml)
        ExceptionHandler.Loggers.Add(logger)
        Try
            ExceptionHandler.HandleException(New InvalidOperationException("first"), "while testing")
            Assert.Equal(MsgBoxResult.Ignore, DivideByZero())

            Dim sFile As String = Path.Combine(sDir, Format(Now, "yyyyMM"), "Log" & Format(Now, "yyyyMMdd") & ".csv")
            Dim doc As New XmlDocument
            doc.LoadXml("<Log>" & File.ReadAllText(sFile) & "</Log>")
            Dim entries As XmlNodeList = doc.SelectNodes("/Log/Exception")
            Assert.Equal(2, entries.Count)
            Assert.Equal("first", entries(0).SelectSingleNode("Message").InnerText)
            Assert.Equal("while testing", entries(0).SelectSingleNode("AdditionalInfo").InnerText)
            Assert.Equal(GetType(DivideByZeroException).FullName, entries(1).SelectSingleNode("Type").InnerText)
        Finally
            ExceptionHandler.Loggers.Remove(logger)
            If Directory.Exists(sDir) Then Directory.Delete(sDir, True)
        End Try
    End Sub

    Private Shared Function DivideByZero() As MsgBoxResult
        On Error GoTo Failed
        Dim x As Integer = 0
        x = 1 \ x
        Return MsgBoxResult.Ok
Failed:
        Return basErrors.HandleError(Err, True, True, MsgBoxResult.Ignore, "")
    End Function
End Class
