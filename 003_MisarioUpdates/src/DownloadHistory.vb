''' <summary>
''' Download history items read from the XML files in DownloadHistoryPath, ordered newest first
''' after Load.
''' </summary>
Public Class DownloadHistory
    Inherits List(Of DownloadHistoryItem)

#Region " Private Classes "

    Private Class ByDateComparer
        Implements IComparer(Of DownloadHistoryItem)

        Public Function Compare(ByVal x As DownloadHistoryItem, ByVal y As DownloadHistoryItem) As Integer Implements System.Collections.Generic.IComparer(Of DownloadHistoryItem).Compare
            Return x.Date.CompareTo(y.Date)
        End Function
    End Class

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Load(ByVal eType As enumDownloadType) As Boolean
        Clear()
        Try
            For Each sFile As String In System.IO.Directory.GetFiles(Globals.IniSettings.DownloadHistoryPath, "*.xml")
                Dim item As New DownloadHistoryItem
                If item.LoadByFileName(sFile) Then
                    ' enumDownloadType.Any keeps every item regardless of its type.
                    If item.Type = eType OrElse eType = enumDownloadType.Any Then
                        Add(item)
                    End If
                End If
            Next
            ' Sorting ascending by Date and then reversing leaves the newest item first.
            Sort(New ByDateComparer)
            Reverse()
            Return True
        Catch ex As Exception
            Globals.DebugEvent(ex.ToString)
            Return False
        End Try
    End Function

End Class
