' Shows an arbitrary object as a lazily built tree and puts the selected node's object in a
' property grid. ShowObject wraps the root object in a ClassObjectInfo and adds it through
' AddNode, which stores the ObjectInfo in the node's Tag and adds an untagged placeholder child
' when the object is not Nothing. Expanding a node replaces that placeholder with real children
' from AddSubNodes: first enumerated elements, then properties. Selecting a node reads its Tag
' back to fill the grid.
Imports Misario.Utility

Public Class ctlObjectBrowser

    Private _CurrentNode As TreeNode

#Region "Public Methods"

    Public Sub ShowObject(ByVal data As Object)
        Try
            Me.tvObject.BeginUpdate()
            Me.tvObject.Nodes.Clear()
            If data IsNot Nothing Then
                Dim objInfo As ObjectInfo = New ClassObjectInfo(data)
                Me.AddNode(Me.tvObject.Nodes, objInfo)
                If Me.tvObject.Nodes.Count > 0 Then
                    ' Expanding the root raises BeforeExpand, so its first level of children is
                    ' built here.
                    Me.tvObject.Nodes.Item(0).Expand()
                End If
            End If
            Me.tvObject.EndUpdate()
        Catch exc As Exception
            Exceptions.ExceptionHandler.HandleException(exc)
        End Try
    End Sub

#End Region

#Region "Private Methods"

    Private Sub AddSubNodes(ByVal node As TreeNode, ByVal objInfo As ObjectInfo)
        Try
            Dim enumerable As IEnumerable = TryCast(objInfo.Object, IEnumerable)
            ' Strings are excluded even though they are IEnumerable, so they are not split into
            ' one child per character.
            If enumerable IsNot Nothing AndAlso (Not TypeOf objInfo.Object Is String) Then
                Dim i As Integer = 0
                For Each element As Object In enumerable
                    ' The counter gives each element its zero-based position, so a list of three
                    ' items yields children at 0, 1 and 2.
                    Me.AddNode(node.Nodes, New EnumeratedObjectInfo(i, element))
                    i = i + 1
                Next element
            End If

            Dim objInfos As New List(Of ObjectInfo)
            For Each propertyInfo As Reflection.PropertyInfo In objInfo.Object.GetType().GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                ' Indexed properties are skipped because reading them through reflection would
                ' need index arguments.
                If propertyInfo.GetIndexParameters.Length = 0 Then
                    objInfos.Add(New PropertyObjectInfo(objInfo.Object, propertyInfo))
                End If
            Next propertyInfo
            objInfos.Sort()
            For Each memberInfo As ObjectInfo In objInfos
                Me.AddNode(node.Nodes, memberInfo)
            Next memberInfo
        Catch exc As Exception
            Exceptions.ExceptionHandler.HandleException(exc)
        End Try
    End Sub

    Private Sub AddNode(ByVal nodes As TreeNodeCollection, ByVal objInfo As ObjectInfo)
        Try
            Dim node As New TreeNode(objInfo.Text)
            node.ImageIndex = objInfo.ImageIndex
            node.SelectedImageIndex = objInfo.ImageIndex
            ' The Tag is what BeforeExpand and AfterSelect read back; only placeholder children
            ' lack it.
            node.Tag = objInfo
            Me.AddExpansionIndicator(node, objInfo)
            nodes.Add(node)
        Catch exc As Exception
            Exceptions.ExceptionHandler.HandleException(exc)
        End Try
    End Sub

    Private Sub AddExpansionIndicator(ByVal node As TreeNode, ByVal objInfo As ObjectInfo)
        Try
            ' With no placeholder a Nothing value shows no expand glyph, so AddSubNodes never runs
            ' on Nothing.
            If objInfo.Object Is Nothing Then
                Exit Sub
            End If
            node.Nodes.Add("(null)")
        Catch exc As Exception
            Exceptions.ExceptionHandler.HandleException(exc)
        End Try
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub tvObject_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvObject.MouseUp
        If e.Button = MouseButtons.Left Then
            Me._CurrentNode = Me.tvObject.GetNodeAt(e.Location)
        End If
    End Sub

    Private Sub tvObject_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvObject.BeforeExpand
        ' A single untagged child is the placeholder, so the children are built only on the first
        ' expansion and later expansions keep them.
        If e.Node.Nodes.Count = 1 AndAlso e.Node.Nodes(0).Tag Is Nothing Then
            e.Node.Nodes.Clear()
            Me.AddSubNodes(e.Node, CType(e.Node.Tag, ObjectInfo))
        End If
    End Sub

    Private Sub tvObject_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvObject.AfterSelect
        ' Untagged placeholder nodes fail this test and leave the grid unchanged.
        If TypeOf e.Node.Tag Is ObjectInfo Then
            Dim objInfo As ObjectInfo = CType(e.Node.Tag, ObjectInfo)
            Me.PropertyGrid1.SelectedObject = objInfo.Object
        End If
    End Sub

#End Region

End Class
