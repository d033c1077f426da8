''' <summary>
''' Install history items read from the XML files in InstallHistoryPath, with no type filter.
''' </summary>
Public Class InstallHistory
    Inherits List(Of InstallHistoryItem)

#Region " Private Classes "

    Private Class ByDateComparer
        Implements IComparer(Of InstallHistoryItem)

        Public Function Compare(ByVal x As InstallHistoryItem, ByVal y As InstallHistoryItem) As Integer Implements System.Collections.Generic.IComparer(Of InstallHistoryItem).Compare
            Return x.Date.CompareTo(y.Date)
        End Function
    End Class

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Load() As Boolean
        Clear()
        Try
            For Each sFile As String In System.IO.Directory.GetFiles(Globals.IniSettings.InstallHistoryPath, "*.xml")
                Dim item As New InstallHistoryItem
                ' Files that fail to load are skipped, and Load still returns True.
                If item.LoadByFileName(sFile) Then
                    Add(item)
                End If
            Next
            ' Sorting ascending by Date and then reversing puts the newest install first.
            Sort(New ByDateComparer)
            Reverse()
            Return True
        Catch ex As Exception
            Globals.DebugEvent(ex.ToString)
            Return False
        End Try
    End Function

End Class
