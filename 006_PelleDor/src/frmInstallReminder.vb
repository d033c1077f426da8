#Region " Imports "
Imports Misario.Utility
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Graphics
Imports Misario.Updates
Imports Misario.Windows.Forms
#End Region

Public Class frmInstallReminder

#Region " Private Classes "
  ''' <summary>
  ''' Orders items oldest first by DateReleased; items must not be Nothing.
  ''' </summary>
  Private Class ByReleaseDateHistoryComparer
    Implements IComparer(Of UpdateHistoryItem)
#Region " Methods "
    Public Function Compare(ByVal x As UpdateHistoryItem, ByVal y As UpdateHistoryItem) As Integer Implements System.Collections.Generic.IComparer(Of UpdateHistoryItem).Compare
      ' Items with the same DateReleased compare equal, so their order after sorting is not fixed.
      Return x.DateReleased.CompareTo(y.DateReleased)
    End Function
#End Region
  End Class
#End Region

#Region " Enums "
  Public Enum enumResponse
    InstallNow
    DoNotInstallNow
  End Enum
#End Region

#Region " Properties "
  Private _UpdateList As List(Of UpdateHistoryItem)
  Public Property UpdateList() As List(Of UpdateHistoryItem)
    Get
      Return _UpdateList
    End Get
    Set(ByVal value As List(Of UpdateHistoryItem))
      ' Before the form has a handle the list is only stored, and the Load handler fills the list
      ' view. After that, assigning Nothing makes the sort throw; the handler in LoadUpdateList
      ' reports it and the list view keeps its old items.
      _UpdateList = value
      LoadUpdateList()
    End Set
  End Property

  Public Property Response() As enumResponse
    Get
      If rdoInstallNow.Checked = True Then
        Return enumResponse.InstallNow
      ElseIf rdoInstallLater.Checked = True Then
        Return enumResponse.DoNotInstallNow
      End If
    End Get
    Set(ByVal value As enumResponse)
      rdoInstallNow.Checked = (value = enumResponse.InstallNow)
      rdoInstallLater.Checked = (value = enumResponse.DoNotInstallNow)
    End Set
  End Property
#End Region

#Region " Methods "
  Private Sub SetupForm()
    Try

      ' Setup the form icon
      Dim aGraphicsType As Type = GetType(Misario.Updates.ctlCustomerInfo)
      Const aSmallIconSize As MultiIcon.enumIconSizes = MultiIcon.enumIconSizes.Small
      Const aLargeIconSize As MultiIcon.enumIconSizes = MultiIcon.enumIconSizes.ExtraLarge ' Had problems with jaggies at 64x64

      Me.Icon = IconFactory.GetIconFromResource("normal", aSmallIconSize, aGraphicsType)
      Me.pbStatusIcon.SetIcon(IconFactory.GetIconFromResource("Green01", aLargeIconSize, aGraphicsType))
    Catch ex As Exception
      ' Icon failures are reported, and the form still opens without them.
      ExceptionHandler.HandleException(ex)
    End Try
  End Sub

#Region " List View "
  Private Delegate Sub LoadUpdateListDelegate()
  Private Sub LoadUpdateList()
    Try

      ' InvokeRequired and BeginInvoke both depend on a window handle, so until the form has one
      ' the list is left for the Load handler to fill on the form's own thread.
      If Not Me.IsHandleCreated = True Then
        Exit Sub
      End If

      If lvUpdateList.InvokeRequired = True Then
        ' Updates may come from a non-gui thread
        ' So invoke before access 
        Dim aDelegate As New LoadUpdateListDelegate(AddressOf LoadUpdateList)
        ' BeginInvoke returns at once, so the setter can return before the list view is filled.
        lvUpdateList.BeginInvoke(aDelegate)
      Else

        ' Load the update list

        ' Sort. Sort ascending. Reverse. Good trick for descending order
        _UpdateList.Sort(New ByReleaseDateHistoryComparer)
        ' Sort and Reverse reorder the caller's own list in place, so the caller also sees it
        ' newest first.
        _UpdateList.Reverse()

        lvUpdateList.BeginUpdate()
        lvUpdateList.Items.Clear()

        ' Add the columns that pertain to this object
        For Each aUpdate As UpdateHistoryItem In _UpdateList
          Dim aItem As New System.Windows.Forms.ListViewItem(aUpdate.Product)
          aItem.SubItems.Add(aUpdate.Version)
          aItem.SubItems.Add(aUpdate.DateReleased.ToShortDateString)
          aItem.Tag = aUpdate
          lvUpdateList.Items.Add(aItem)
        Next

        ' Size the columns
        FormsHelpers.AutosizeListViewColumns(lvUpdateList)
        lvUpdateList.EndUpdate()

      End If
    Catch ex As Exception
      ExceptionHandler.HandleException(ex)
    End Try
  End Sub
#End Region

#End Region

#Region " Event Handlers "
  Private Sub frmInstallReminder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' Fill the list view with any list assigned before the handle existed
    If _UpdateList IsNot Nothing Then
      LoadUpdateList()
    End If
  End Sub

  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    ' Setting DialogResult closes a form shown with ShowDialog.
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
  End Sub
#End Region

#Region " Constructors "
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    SetupForm()

  End Sub
#End Region

End Class
