Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace Exceptions

    ''' <summary>
    ''' Appends each exception to a file. [[format]] tokens in the path, such as [[yyyyMM]], are
    ''' replaced with the current date when an entry is written, and missing folders are created.
    ''' </summary>
    Public Class FileExceptionLogger
        Inherits ExceptionLogger

        Public Enum enumFileFormat
            Xml
        End Enum

        Private _FilePath As String
        Private _Format As enumFileFormat
        Private Shared _SyncObj As New Object

        Private ReadOnly Property FilePath() As String
            Get
                Return Regex.Replace(_FilePath, "\[\[(.+?)\]\]", Function(m As Match) Format(Now, m.Groups(1).Value))
            End Get
        End Property

        Public Overrides Sub Log(ByVal info As ExceptionInfo)
            Dim sPath As String = FilePath
            Dim settings As New XmlWriterSettings
            settings.ConformanceLevel = ConformanceLevel.Fragment
            settings.Indent = True
            SyncLock _SyncObj
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(sPath)))
                Using sw As New StreamWriter(sPath, True), xw As XmlWriter = XmlWriter.Create(sw, settings)
                    xw.WriteStartElement("Exception")
                    xw.WriteAttributeString("Time", info.Time.ToString("s"))
                    xw.WriteAttributeString("Machine", info.MachineName)
                    xw.WriteAttributeString("User", info.UserName)
                    xw.WriteElementString("Type", info.Exception.GetType.FullName)
                    xw.WriteElementString("Message", info.Exception.Message)
                    xw.WriteElementString("AdditionalInfo", info.AdditionalInfo)
                    xw.WriteElementString("Details", info.Exception.ToString)
                    xw.WriteEndElement()
                    xw.Flush()
                    sw.WriteLine()
                End Using
            End SyncLock
        End Sub

        Public Sub New(ByVal sFilePath As String, ByVal eFormat As enumFileFormat)
            _FilePath = sFilePath
            _Format = eFormat
        End Sub
    End Class

End Namespace
