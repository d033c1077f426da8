' Shows one product version's release notes, supplied as an MHTML string, in an embedded web
' browser with print, preview and save options. LoadForm writes the string to a temporary .mht
' file and navigates the browser to it. Save As copies that same file to a path the user picks,
' and closing the form deletes it. The menu handlers share the temp path and history item set in
' LoadForm, so LoadForm is expected to return True before Save As is used.
Option Strict On
Option Explicit On
Imports System.IO.Path
Imports Misario.Utility.Exceptions.ExceptionHandler
Imports Misario.Updates
Imports Misario.Updates.Globals
Imports Misario.Utility.Graphics
Imports Misario.Utility.Exceptions
Imports Misario.Windows.Forms.FormsHelpers

Public Class frmReleaseNotesBrowser
    ''' <summary>
    ''' Empty until LoadForm runs; File.Exists on an empty path is False, so closing early has
    ''' nothing to delete.
    ''' </summary>
    Private _FilePath As String = ""
    Private _HistoryItem As UpdateHistoryItem
    Private Sub SetupForm()
        Try
            Me.Icon = IconFactory.GetIconFromResource("update", MultiIcon.enumIconSizes.Large, GetType(misario.updates.ctlCustomerInfo))
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only after the notes are written and navigation has started. A null item, an
    ''' empty string or a reported error all end with the default False.
    ''' </summary>
    Public Function LoadForm(ByVal hi As UpdateHistoryItem, ByVal mhtml As String) As Boolean
        Dim fs As System.IO.FileStream = Nothing
        Dim sw As System.IO.StreamWriter = Nothing
        Try
            If Not hi Is Nothing AndAlso Len(mhtml) > 0 Then
                ' GetTempFileName creates an empty .tmp file; renaming it to add .mht gives the
                ' browser and Save As a file of the release-note type.
                _FilePath = IO.Path.GetTempFileName
                If System.IO.File.Exists(_FilePath) Then
                    System.IO.File.Move(_FilePath, _FilePath & ".mht")
                    _FilePath = _FilePath & ".mht"
                End If
                _HistoryItem = hi
                Me.Text = _HistoryItem.Product + " v" + _HistoryItem.Version + " Release Notes"
                If System.IO.File.Exists(_FilePath) Then
                    ' FileMode.Open needs an existing file, hence the check above; the file is new
                    ' and empty, so it ends up holding only mhtml.
                    fs = New System.IO.FileStream(_FilePath, System.IO.FileMode.Open)
                    sw = New System.IO.StreamWriter(fs, System.Text.Encoding.UTF8)
                    sw.Write(mhtml)
                    sw.Flush()
                    sw.Close()
                    Me.WebBrowser1.Navigate(_FilePath)
                    Return True
                End If

            End If
        Catch ex As Exception
            HandleException(ex)

        Finally
            ' On an exception this releases the writer and stream left open; after the Close
            ' above, disposing again does no harm.
            If Not sw Is Nothing Then
                sw.Dispose()
                sw = Nothing
            End If
            If Not fs Is Nothing Then
                fs.Dispose()
                fs = Nothing
            End If
        End Try
    End Function

    Private Sub miPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPrint.Click
        Me.WebBrowser1.ShowPrintDialog()
    End Sub

    Private Sub miExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miExit.Click
        Me.Close()
    End Sub

    Private Sub miPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPrintPreview.Click
        Me.WebBrowser1.ShowPrintPreviewDialog()
    End Sub

    ''' <summary>
    ''' A failed delete is shown only in SupportMode and is otherwise ignored, so closing is never
    ''' blocked.
    ''' </summary>
    Private Sub frmReleaseNotesBrowser_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If System.IO.File.Exists(_FilePath) Then
                System.IO.File.Delete(_FilePath)
            End If
        Catch ex As Exception
            If SupportMode Then
                HandleException(ex)
            End If
        End Try
    End Sub
    Private Sub miSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveAs.Click
        Try
            Dim sd As New SaveFileDialog
            sd.Filter = "Release Note File (*.mht)|*.mht"
            sd.OverwritePrompt = True
            sd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            sd.Title = "Save Release Notes"
            ' Product " My App " with version "1.2" gives the suggested name "My_App_v1.2".
            sd.FileName = Me._HistoryItem.Product.Trim.Replace(" ", "_") + "_v" + Me._HistoryItem.Version
            If sd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' File.Copy without overwrite throws when the target exists, so a file the user
                ' already agreed to replace is deleted first.
                If IO.File.Exists(sd.FileName) Then
                    IO.File.Delete(sd.FileName)
                End If
                IO.File.Copy(_FilePath, sd.FileName)
            End If
            sd.Dispose()
            sd = Nothing
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub frmReleaseNotesBrowser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
    End Sub
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        SetupForm()
    End Sub
End Class
