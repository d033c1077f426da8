' Shows a saved license in three views: a Yes/No validity box, a list of licensed items and a tree
' of constraints. LoadControlAsync starts a background worker that builds a new License. The
' worker loads the license from the INI settings' license file path when that file exists, then
' calls the validity, item and constraint refresh routines in turn. Each refresh routine re-posts
' itself to the UI thread when called from the worker, and all three read the shared _License
' field. The Refresh button refreshes license data through the manager, flushes the web service
' queue when a connection is possible, then reloads.
Imports Misario.Licensing
Imports Misario.Windows
Imports Misario.Windows.Forms
Imports Misario.Windows.Threading
Imports Misario.Utility
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Graphics

Public Class ctlLicensing

#Region " Delegate Declarations "

    Private Delegate Sub ValidateLicenseDelegate()
    Private Delegate Sub RefreshLicensedItemsDelegate()
    Private Delegate Sub RefreshLicenseConstraintsDelegate()

#End Region


#Region " Member Variables "
    ''' <summary>
    ''' The worker runs the license load off the UI thread. RunWorkerAsync throws
    ''' InvalidOperationException while a load is still running.
    ''' </summary>
    Private WithEvents _LoadWorker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Replaced by each DoWork run and read by the refresh routines on the UI thread. It is Nothing
    ''' before the first load, and the routines treat that as no license.
    ''' </summary>
    Private _License As License
    Private _Manager As UpdateManager
#End Region


#Region " Public Declarations "

    Public Property Manager() As UpdateManager
        Get
            Return _Manager
        End Get
        Set(ByVal value As UpdateManager)
            _Manager = value
        End Set
    End Property

    Public Sub LoadControlAsync()
        Try
            ' A second call while the worker is busy, such as a quick second Refresh click, throws
            ' here. The catch hands the exception to the handler instead of starting another load.
            _LoadWorker.RunWorkerAsync()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region


#Region " Private Methods "

    Private Sub ValidateLicense()
        Try
            ' Called from the worker, this posts the same method to the UI thread and returns at
            ' once. The posted call then finds InvokeRequired false and runs the rest.
            If txtIsValid.InvokeRequired Then
                Dim d As New ValidateLicenseDelegate(AddressOf ValidateLicense)
                txtIsValid.BeginInvoke(d)
                Exit Sub
            End If

            'Be sure that the window handle is created, as we use
            'meathods like BeginInvoke which requires a handle.
            If Me.IsHandleCreated = False Then
                Me.CreateHandle()
            End If

            ' A missing license and one whose IsValid is False both show "No" on dark red.
            If _License Is Nothing = False AndAlso _License.IsValid = True Then
                txtIsValid.Text = "Yes"
                txtIsValid.ForeColor = Color.White
                txtIsValid.BackColor = Color.DarkGreen
            Else
                txtIsValid.Text = "No"
                txtIsValid.ForeColor = Color.White
                txtIsValid.BackColor = Color.DarkRed
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Public Sub RefreshLicensedItems()
        Try
            If lvLicensedItems.InvokeRequired Then
                Dim d As New RefreshLicensedItemsDelegate(AddressOf RefreshLicensedItems)
                lvLicensedItems.BeginInvoke(d)
                Exit Sub
            End If

            'Be sure that the window handle is created, as we use
            'meathods like BeginInvoke which requires a handle.
            If Me.IsHandleCreated = False Then
                Me.CreateHandle()
            End If

            lvLicensedItems.BeginUpdate()

            ' Clearing first keeps repeated loads from duplicating rows. With no license the list
            ' stays empty.
            lvLicensedItems.Items.Clear()

            If _License Is Nothing = False Then
                For Each item As LicensedItem In _License.LicensedItems.Values
                    Me.AddLicensedItemToList(item)
                Next
            End If


            '*************************************************
            'AUTOSIZE COLUMNS
            '*************************************************
            FormsHelpers.AutosizeListViewColumns(lvLicensedItems)

            lvLicensedItems.EndUpdate()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Public Sub RefreshLicenseConstraints()
        Try
            If tvConstraints.InvokeRequired Then
                Dim d As New RefreshLicenseConstraintsDelegate(AddressOf RefreshLicenseConstraints)
                tvConstraints.BeginInvoke(d)
                Exit Sub
            End If

            'Be sure that the window handle is created, as we use
            'meathods like BeginInvoke which requires a handle.
            If Me.IsHandleCreated = False Then
                Me.CreateHandle()
            End If

            ' Stays Nothing when there is no license, so the tree is left empty and the
            ' EnsureVisible step at the end is skipped.
            Dim prentNode As TreeNode = Nothing

            tvConstraints.BeginUpdate()

            tvConstraints.Nodes.Clear()

            If _License Is Nothing = False Then

                ' The root node is bold and coloured by the license's overall validity, and every
                ' constraint hangs below it.
                prentNode = tvConstraints.Nodes.Add("License")

                prentNode.NodeFont = New Font(tvConstraints.Font, FontStyle.Bold)
                prentNode.ForeColor = Color.White
                If _License.IsValid = True Then
                    prentNode.BackColor = Color.DarkGreen
                Else
                    prentNode.BackColor = Color.DarkRed
                End If

                AddConstraintsToList(_License.Constraints, prentNode.Nodes)
            End If

            tvConstraints.ExpandAll()

            tvConstraints.EndUpdate()

            If prentNode Is Nothing = False Then
                ' After ExpandAll, this scrolls the tree so the root node is in view.
                prentNode.EnsureVisible()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a row of key, value and end date, with the LicensedItem kept in Tag. The default
    ''' index -1 appends the row, and any index of 0 or more inserts it at that position. If an
    ''' exception is handled, the function returns Nothing.
    ''' </summary>
    Private Function AddLicensedItemToList(ByVal item As LicensedItem, _
                   Optional ByVal index As Integer = -1) As ListViewItem
        Try
            Dim msi As New ListViewItem(item.Key)
            msi.SubItems.Add(item.Value)
            ' Shows "N/A" when NullHandler treats the end date as null, and the short date
            ' otherwise.
            msi.SubItems.Add(CStr(IIf(NullHandler.IsNullDate(item.EndDate), "N/A", item.EndDate.ToShortDateString)))
            msi.Tag = item

            If index > -1 Then
                lvLicensedItems.Items.Insert(index, msi)
            Else
                lvLicensedItems.Items.Add(msi)
            End If
            Return msi
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    Private Sub AddConstraintsToList(ByVal items As Constraints.ConstraintCollection, ByVal nodes As TreeNodeCollection)
        Try
            For Each item As Constraints.Constraint In items
                AddConstraintToList(item, nodes)
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one node named after the constraint's runtime type, with a pale green or pale red
    ''' background by validity and one child per value in the form "key - value". Container
    ''' constraints recurse through AddConstraintsToList, so the tree mirrors the constraint
    ''' nesting. Only leaf constraints are bold.
    ''' </summary>
    Private Sub AddConstraintToList(ByVal item As Constraints.Constraint, ByVal nodes As TreeNodeCollection)
        Try
            Dim node As TreeNode = nodes.Add(item.GetType.Name)

            Dim values As Dictionary(Of String, String) = item.GetConstraintValues()

            If item.IsValid() Then
                node.BackColor = Color.FromArgb(200, 255, 200)
            Else
                node.BackColor = Color.FromArgb(255, 200, 200)
            End If

            For Each key In values.Keys
                'Add values
                node.Nodes.Add(key & " - " & values(key))
            Next

            If TypeOf item Is Constraints.ContainerConstraint Then
                AddConstraintsToList(DirectCast(item, Constraints.ContainerConstraint).Constraints(), node.Nodes)
            Else
                node.NodeFont = New Font(tvConstraints.Font, FontStyle.Bold)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Try
            ' Runs synchronously on the UI thread before the reload starts, so the worker's load
            ' happens after it returns.
            _Manager.RefreshLicenseData(True)

            If _Manager.CanConnect() Then
                WebSvcQueue.Flush()
            End If

            'Automates the refresh of line items
            Me.LoadControlAsync()

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

    Private Sub _LoadWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _LoadWorker.DoWork
        Try
            ' Each run starts from a fresh License. When the file is absent, the unloaded License
            ' is shown as whatever its IsValid reports.
            _License = New License()
            If System.IO.File.Exists(Globals.IniSettings.LicenseFilePath) Then
                _License.Load(Globals.IniSettings.LicenseFilePath) 'Load the saved license file.
            End If

            ' Each call posts its work to the UI thread and returns, so the three updates run
            ' there in this order.
            ValidateLicense()
            RefreshLicensedItems()
            RefreshLicenseConstraints()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
End Class
