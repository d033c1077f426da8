Imports System
Imports System.Text
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Drawing
Imports Misario.Utility.Exceptions

Namespace Data

    ''' <summary> A recordset class.  Do not use this class to perform changes to very large record sets 
    ''' as it works with the entire set in memory.  If you need to change every record in a very large recordset, it
    ''' is better to use the raw SQL command for that. </summary>
    <CLSCompliant(True)> _
    Public Class Recordset
        Implements IDisposable, System.Collections.IEnumerable, IListSource

        Private _InstanceID As String = DataHelpers.GenGUID()
        Private _Fields As FieldCollection = New FieldCollection(Me)
        Private _Table As DataTable
        ''' <summary>
        ''' Zero-based index into _Table.DefaultView, so it follows the active Filter and Sort. A
        ''' value of -1 means before the first row.
        ''' </summary>
        Private _CurrentRecord As Integer = -1
        Private _IsOpen As Boolean = False
        Private _InsertCommand, _UpdateCommand, _SelectCommand, _DeleteCommand As DbCommand
        ''' <summary>
        ''' The recordset owns this connection. Replacing it, setting it to Nothing, or calling
        ''' Dispose disposes the previous object, even one the caller passed in.
        ''' </summary>
        Private _ActiveConnection As DbConnection
        Private _SQL As String
        Private _CursorType As enumCursorType = enumCursorType.Dynamic
        Private _Reader As DbDataReader
        Private _Database As Database

        Public Event Opened As EventHandler
        Public Event Closed As EventHandler
        Public Event CursorPositionChanged As EventHandler

        Protected Overridable Sub OnCursorPositionChanged()
            RaiseEvent CursorPositionChanged(Me, New EventArgs)
        End Sub

        Protected Overridable Sub OnOpened()
            RaiseEvent Opened(Me, New EventArgs)
        End Sub

        Protected Overridable Sub OnClosed()
            RaiseEvent Closed(Me, New EventArgs)
        End Sub

        ''' <summary> Gets the instance id of this recordset, which can be used to uniquely identify this recordset </summary>
        Public ReadOnly Property InstanceID() As String
            Get
                Return _InstanceID
            End Get
        End Property

        ''' <summary> Gets/sets SQL command text that is assigned to the recordset until the next open method. </summary>
        Public Property CommandText() As String
            Get
                Return _SQL
            End Get
            Set(ByVal value As String)
                _SQL = value
            End Set
        End Property

        ''' <summary> Gets the cursor type of this recordset </summary>
        Public ReadOnly Property CursorType() As enumCursorType
            Get
                Return _CursorType
            End Get
        End Property

        ''' <summary> Gets an object reference to the underlying DataReader object or returns Nothing if
        ''' the recordset is not based purely on a DataReader object </summary>
        ''' <remarks> The DataReader object is only available when cursor type is firehose. </remarks>
        Public ReadOnly Property DataReader() As DbDataReader
            Get
                Return _Reader
            End Get
        End Property

        ''' <summary> Returns the data as a dataview object </summary>
        Public ReadOnly Property DataView() As DataView
            Get
                Return _Table.DefaultView
            End Get
        End Property

        ''' <summary> Returns/sets the DataTable that represents the entire recordset </summary>
        Public Property DataTable() As DataTable
            Get
                Return _Table
            End Get
            Set(ByVal value As DataTable)
                _Table = value
                ' Assigning Nothing leaves the flag as it was, but IsOpen re-derives it as False.
                If Not IsNothing(_Table) Then
                    _IsOpen = True
                End If
                MoveFirst()
            End Set
        End Property

        Public Property [Filter](Optional ByVal bDoReplace As Boolean = True) As String
            Get
                Return _Table.DefaultView.RowFilter
            End Get
            Set(ByVal value As String)
                If Not CursorType = enumCursorType.Dynamic Then
                    Throw New Exception("The Filter property is not supported on firehose cursors.")
                End If
                ' Tabs and CR-LF become spaces, and each pair of spaces becomes one, so four
                ' spaces end up as two. " , " becomes ", ", and '{x}' becomes 'x'. For example, "A
                ' = '{x}'" followed by two tabs and "AND B = 1" becomes "A = 'x' AND B = 1". The
                ' same changes apply inside quoted values. Passing bDoReplace False sets the text
                ' unchanged.
                If bDoReplace AndAlso Not IsNothing(value) Then
                    value = value.Replace(Chr(9), " ").Replace(vbCrLf, " ").Replace("  ", " ").Replace(" , ", ", ").Replace("'{", "'").Replace("}'", "'")
                End If
                _Table.DefaultView.RowFilter = value
                ' Filter and Sort change which rows the view holds and their order. _CurrentRecord
                ' indexes the view, so the cursor goes back to the first row.
                MoveFirst()
            End Set
        End Property

        ''' <summary> Gets/sets what columns to sort the recordset by </summary>
        Public Property Sort() As String
            Get
                Return _Table.DefaultView.Sort
            End Get
            Set(ByVal value As String)
                If Not CursorType = enumCursorType.Dynamic Then
                    Throw New Exception("The Filter property is not supported on firehose cursors.")
                End If

                If Not IsNothing(value) Then
                    ' Sort always applies the same clean-up as Filter, with no way to turn it off.
                    value = value.Replace(Chr(9), " ").Replace(vbCrLf, " ").Replace("  ", " ").Replace(" , ", ", ").Replace("'{", "'").Replace("}'", "'")
                End If
                _Table.DefaultView.Sort = value
                MoveFirst()
            End Set
        End Property

        ''' <summary> Convenient method to retrieve the 1-based index of the current record </summary>
        Public ReadOnly Property AbsolutePosition() As Integer
            Get
                Return _CurrentRecord + 1
            End Get
        End Property

        ''' <summary> Gets/sets the current row for this recordset in the DataTable </summary>
        Private Property CurrentRecord() As Integer
            Get
                Return _CurrentRecord
            End Get
            Set(ByVal value As Integer)
                ' CursorPositionChanged is raised only on a real change; moving to the row already
                ' current raises nothing.
                If Not _CurrentRecord = value Then
                    _CurrentRecord = value
                    Me.OnCursorPositionChanged()
                End If
            End Set
        End Property

        ''' <summary> Gets/sets the UpdateCommand for this recordset.  Normally this is automatically created, but you
        ''' can also assign one directly if you so wish </summary>
        Public Property UpdateCommand() As DbCommand
            Get
                Return _UpdateCommand
            End Get
            Set(ByVal value As DbCommand)
                ' Replacing or clearing a command disposes the previous one, even if the caller
                ' still holds it.
                If Not IsNothing(_UpdateCommand) Then
                    _UpdateCommand.Dispose()
                End If
                _UpdateCommand = value
            End Set
        End Property

        ''' <summary> Gets/sets the InsertCommand for this recordset.  Normally this is automatically created, but you
        ''' can also assign one directly if you so wish </summary>
        Public Property InsertCommand() As DbCommand
            Get
                Return _InsertCommand
            End Get
            Set(ByVal value As DbCommand)
                If Not IsNothing(_InsertCommand) Then
                    _InsertCommand.Dispose()
                End If
                _InsertCommand = value
            End Set
        End Property

        ''' <summary> Gets/sets the SelectCommand for this recordset.  Normally this is automatically created, but you
        ''' can also assign one directly if you so wish </summary>
        Public Property SelectCommand() As DbCommand
            Get
                Return _SelectCommand
            End Get
            Set(ByVal value As System.Data.Common.DbCommand)
                If Not IsNothing(_SelectCommand) Then
                    _SelectCommand.Dispose()
                End If
                _SelectCommand = value
            End Set
        End Property

        ''' <summary> Gets/sets the DeleteCommand for this recordset.  Normally this is automatically created, but you
        ''' can also assign one directly if you so wish </summary>
        Public Property DeleteCommand() As DbCommand
            Get
                Return _DeleteCommand
            End Get
            Set(ByVal value As DbCommand)
                If Not IsNothing(_DeleteCommand) Then
                    _DeleteCommand.Dispose()
                End If
                _DeleteCommand = value
            End Set
        End Property

        ''' <summary> Gets/sets the connection object </summary>
        Public Property ActiveConnection() As DbConnection
            Get
                Return _ActiveConnection
            End Get
            Set(ByVal value As DbConnection)
                ' An error while disposing is ignored, and the new value is still stored.
                On Error Resume Next 'this can occur when the current Select Command Connection is replacing the ActiveConnection
                If Not IsNothing(_ActiveConnection) AndAlso _ActiveConnection IsNot value Then
                    _ActiveConnection.Dispose()
                End If
                _ActiveConnection = value
            End Set
        End Property

        ''' <summary> Determine whether or not this recordset is presently open </summary>
        Public ReadOnly Property IsOpen() As Boolean
            Get
                ' Re-derived on each read: once both the table and the reader are gone, the flag
                ' is cleared whatever it held.
                If IsNothing(_Table) AndAlso IsNothing(_Reader) Then
                    _IsOpen = False
                End If
                Return _IsOpen
            End Get
        End Property

        Public ReadOnly Property Fields() As FieldCollection
            Get
                Return _Fields
            End Get
        End Property

        Public ReadOnly Property Item(ByVal Key As String) As Field
            Get
                Return _Fields.Item(Key)
            End Get
        End Property

        Public ReadOnly Property Item(ByVal Index As Integer) As Field
            Get
                Return _Fields.Item(Index)
            End Get
        End Property

        ''' <summary> Returns True if the cursor is after the last record. </summary>
        ''' <remarks>You must use EOF with the MoveFirst, MoveLast, MoveNext, and MovePrevious
        ''' methods to ensure that the current position is valid. </remarks>
        Public ReadOnly Property EOF() As Boolean
            Get
                If CursorType = enumCursorType.Dynamic Then
                    If IsOpen Then
                        ' A dynamic EOF is also True at position -1, so an empty recordset reads
                        ' as both BOF and EOF.
                        Return _CurrentRecord >= _Table.DefaultView.Count OrElse _CurrentRecord < 0
                    Else
                        Return True
                    End If
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return Not IsOpen()
                End If
            End Get
        End Property

        ''' <summary> Determines whether the cursor is before the first record in the recordset. </summary>
        ''' <remarks>You must use BOF with the MoveFirst, MoveLast, MoveNext, and MovePrevious 
        ''' methods to ensure that the current position is valid.  </remarks>
        Public ReadOnly Property BOF() As Boolean
            Get
                If CursorType = enumCursorType.Dynamic Then
                    If IsOpen Then
                        Return _CurrentRecord < 0
                    Else
                        Return True
                    End If
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return Not IsOpen()
                End If
            End Get
        End Property

        ''' <summary> Count:  Returns the number of records in the recordset </summary>
        Public ReadOnly Property RecordCount() As Integer
            Get
                If CursorType = enumCursorType.Dynamic Then
                    If IsOpen Then
                        Return _Table.DefaultView.Count
                    Else
                        Return 0
                    End If
                ElseIf CursorType = enumCursorType.Firehose Then
                    Throw New Exception("Forward-only recordset cursors do not support RecordCount property.")
                End If
            End Get
        End Property

        ''' <summary> Moves the recordset to the ordinal specified by index. </summary>
        ''' <param name="Index">A one-based index to move to </param>
        ''' <remarks>If the index exceeds the number of records in the recordset, the recordset
        ''' is moved to the last valid rercord.  If the index is 0 or less, the recordset is moved to the 
        ''' first record </remarks>
        Public Sub MoveTo(ByVal Index As Integer)
            If CursorType = enumCursorType.Dynamic Then
                If IsOpen Then
                    ' With 5 rows, MoveTo(0) goes to index 0, MoveTo(3) to index 2 and MoveTo(9)
                    ' to index 4. With no rows, an index of 1 or more gives -1 and an index of 0
                    ' or less gives 0; both read as EOF.
                    If Index < 1 Then
                        CurrentRecord = 0
                    ElseIf Index > RecordCount Then
                        CurrentRecord = RecordCount - 1
                    Else
                        CurrentRecord = Index - 1
                    End If
                End If
            ElseIf CursorType = enumCursorType.Firehose Then
                Throw New Exception("Forward-only recordset cursors do not support MoveTo()")
            End If
        End Sub

        ''' <summary> Updates this recordset and all the changes presently made to it. </summary>
        Public Sub Update()
            Dim da As DataAdapter = _Database.Provider.CreateDataAdapter(_SelectCommand)
            Dim ds As DataSet
            Dim cb As DbCommandBuilder

            If CursorType <> enumCursorType.Dynamic Then
                Throw New Exception("Recordsets with cursors of type " & CursorType.ToString & " are not updatable.")
            End If
            ' The connection is opened here so the adapter leaves it open for the whole update,
            ' and the explicit Close below returns it to the closed state. Open disposes the
            ' connection unless Updatable is True, and Open with a DataTable or DataView sets it
            ' to Nothing. Update therefore needs an Open with Updatable True before it.
            If Me._ActiveConnection.State <> ConnectionState.Open Then
                _ActiveConnection.Open()
            End If
            ' The builder derives the missing commands from the select command's text and result
            ' schema. Commands already assigned through the properties are kept. Generated update
            ' and delete commands need the select to return a primary key or unique column.
            If IsNothing(_InsertCommand) OrElse IsNothing(_UpdateCommand) OrElse IsNothing(_DeleteCommand) Then
                cb = _Database.Provider.CreateCommandBuilder(da)
                If _UpdateCommand Is Nothing Then
                    Me.UpdateCommand = cb.GetUpdateCommand
                End If
                If _DeleteCommand Is Nothing Then
                    Me.DeleteCommand = cb.GetDeleteCommand
                End If
                If _InsertCommand Is Nothing Then
                    Me.InsertCommand = cb.GetInsertCommand
                End If
            End If
            _Database.Provider.SetCrudCommands(da, Me._InsertCommand, Me._SelectCommand, Me._UpdateCommand, Me._DeleteCommand)
            ' Every command, whether generated or assigned by a caller, is pointed at the
            ' recordset's own connection, replacing any connection it was built with.
            _InsertCommand.Connection = _ActiveConnection
            _SelectCommand.Connection = _ActiveConnection
            _UpdateCommand.Connection = _ActiveConnection
            _DeleteCommand.Connection = _ActiveConnection
            ds = New DataSet(Me.GetType.Name)
            ' A DataTable can belong to only one DataSet, so Add throws while the table is still
            ' held by another one. Open detaches the filled table from its DataSet for this
            ' reason. The table is removed again after the update so that the next Update can add
            ' it once more.
            ds.Tables.Add(_Table)
            ' Update(DataSet) works on the table with the adapter's default source name, "Table",
            ' which is the name Fill gives the first result in Open. A table supplied through
            ' Open(DataTable) or the DataTable property under another name is not found. After a
            ' successful update the adapter accepts the changes, so a second Update sends only
            ' newer edits.
            RunAdapterUpdate(da, ds)
            da.Dispose()
            'From MSDN article: As with the Fill method, if the connection is closed, the Update method opens it, 
            'retrieves the data, and then closes it. However, if it is already open, the Update method leaves it open.
            'I want to leave the connection closed.  Also, the adapter closes the connection after the update
            'is completed so it becomes useless really after use.  Therefore, close the connection when done.
            ds.Tables.RemoveAt(0)
            ' Closed rather than disposed, so the same connection object can serve a later Update.
            _ActiveConnection.Close()
            _Database.RegisterDatabaseHit()
            Exit Sub
            Select Case HandleError(Err, True)
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
        End Sub

        ''' <summary> Runs the adapter update, releasing the adapter, table and connection if it fails </summary>
        Private Sub RunAdapterUpdate(ByVal da As DataAdapter, ByVal ds As DataSet)
            Try
                da.Update(ds)
            Catch ex As Exception
                da.Dispose()
                ds.Tables.RemoveAt(0)
                _ActiveConnection.Close()
                Throw
            End Try
        End Sub

        ''' <summary> Deletes the current record in the DataTable </summary>
        Public Sub Delete()
            If CursorType <> enumCursorType.Dynamic Then
                Throw New Exception("Recordsets with cursors of type " & CursorType.ToString & " are not updatable.")
            End If
            If Not IsNothing(_Table) AndAlso _CurrentRecord >= 0 Then
                ' The cursor is not moved. The following row takes over this view position, and
                ' removing the last row leaves the cursor past the end, so EOF is True.
                _Table.DefaultView.Item(_CurrentRecord).Row.Delete()
                Exit Sub
                Select Case HandleError(Err, True)
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Ignore
                        Resume Next
                End Select
            End If
        End Sub

        ''' <summary> Adds a new record to the recordset </summary>
        Public Sub AddNew()
            Dim newrow As DataRow
            If CursorType <> enumCursorType.Dynamic Then
                Throw New Exception("Recordsets with cursors of type " & CursorType.ToString & " are not updatable.")
            End If
            If Not IsNothing(_Table) Then
                newrow = _Table.NewRow
                _Table.Rows.Add(newrow)
                ' Reopens a recordset whose Open returned no rows.
                _IsOpen = True
                ' MoveLast goes to the last row of the view. With a Sort active the new row can
                ' sit elsewhere, and a Filter can hide it.
                Me.MoveLast()
                Exit Sub
                Select Case HandleError(Err, True)
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Ignore
                        Resume Next
                End Select
            End If
        End Sub

        ''' <summary> Creates a DataTable out of a DataView </summary>
        Public Function CreateTableFromView(ByVal dv As DataView) As DataTable
            If IsNothing(dv) Then Throw New ArgumentNullException("DataView", "Invalid DataView object specified")
            ' Clone copies the columns and constraints but no rows.
            Dim tbl As DataTable = dv.Table.Clone
            Dim n As Integer = 0
            Dim ColumnNames(tbl.Columns.Count - 1) As String
            For Each col As DataColumn In tbl.Columns
                ColumnNames(n) = col.ColumnName
                n += 1
            Next
            For Each drv As DataRowView In dv
                Dim dr As DataRow = tbl.NewRow
                ' A column that fails to copy, such as a computed one, is left unset and the
                ' remaining columns are still copied. Rows.Add can still throw on a constraint
                ' such as a non-null column.
                For Each str As String In ColumnNames
                    Try
                        dr.Item(str) = drv.Item(str)
                    Catch ex As Exception
                    End Try
                Next
                ' Rows added this way have RowState Added, so an Update would try to insert every
                ' one.
                tbl.Rows.Add(dr)
            Next
            Return tbl
        End Function

        ''' <summary> Copies a DataRow object to the current record with the same named columns </summary>
        Public Sub CopyDataRowToCurrentRecord(ByVal dr As DataRow)
            If Not IsNothing(dr.Table) Then
                ' An empty recordset gets a new row to copy into; otherwise the current row is
                ' overwritten.
                If RecordCount = 0 Then
                    AddNew()
                End If
                If Not EOF Then
                    ' Taken once: a copied value can move the row in a sorted or filtered view.
                    Dim row As DataRow = _Table.DefaultView.Item(_CurrentRecord).Row
                    For n As Integer = 0 To dr.Table.Columns.Count - 1
                        Dim str As String = dr.Table.Columns.Item(n).ColumnName
                        ' Columns are matched by name, which the column collection compares
                        ' without regard to case. Source columns missing here are skipped.
                        If _Table.Columns.Contains(str) Then
                            row(_Table.Columns(str).Ordinal) = dr(n)
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary> Opens this recordset with a populated DataTable object </summary>
        Public Sub Open(ByVal dt As DataTable)
            ' Setting the property to Nothing disposes the current connection, so a recordset
            ' opened from a table has no connection for Update. The caller's table is used
            ' directly, not copied, and Close or Dispose will dispose it.
            ActiveConnection = Nothing
            _Table = dt
            _IsOpen = True
            MoveFirst()
        End Sub

        ''' <summary> Opens this recordset with a populated DataView object </summary>
        Public Sub Open(ByVal dv As DataView)
            ActiveConnection = Nothing
            ' The view's rows are copied, so the caller's view and table are left alone. Only rows
            ' passing the view's RowFilter are kept, in the view's sort order.
            _Table = CreateTableFromView(dv)
            _IsOpen = True
            MoveFirst()
        End Sub

        ''' <summary> Opens this recordset by running the command text on the connection </summary>
        Public Sub Open(Optional ByVal CommandText As String = "",
                        Optional ByVal ActiveConnection As DbConnection = Nothing,
                        Optional ByVal CommandTimeout As Integer = 0,
                        Optional ByVal CursorType As enumCursorType = enumCursorType.Dynamic,
                        Optional ByVal Updatable As Boolean = False,
                        Optional ByVal params() As DbParameter = Nothing)

            'Firehose = fast forward-only cursor to read data as fast as possible
            'Dynamic = complete fill to provide scrollable, updatable cursor
            Dim da As DataAdapter = Nothing
            Dim cmd As DbCommand = Nothing

            ' Close disposes the previous table, closes any reader and raises Closed even when
            ' nothing was open. The new cursor type is stored before any branch below reads it.
            Me.Close()
            _CursorType = CursorType
            If Not ActiveConnection Is Nothing Then
                Me.ActiveConnection = ActiveConnection
            End If
            ' An empty CommandText keeps the text from the last Open or from the CommandText
            ' property. Nothing is not accepted, since its Length is read.
            If CommandText.Length > 0 Then
                _SQL = CommandText
            End If
            ' With no SQL and no connection, the recordset opens as an empty in-memory table with
            ' no columns, to be built with Fields.Append and AddNew. This path needs no Database,
            ' raises no Opened event and counts no database hit.
            If Len(_SQL) = 0 AndAlso _ActiveConnection Is Nothing Then
                _Table = New DataTable
                _IsOpen = True
                Return
            ElseIf Len(_SQL) = 0 Then
                Throw New Exception("CommandText argument is required to open a recordset.")
            ElseIf _ActiveConnection Is Nothing Then
                Throw New Exception("A valid ActiveConnection is required to open a recordset.")
            End If
            ' Needs the Database passed to New(db); the parameterless constructor leaves _Database
            ' as Nothing.
            cmd = _Database.Provider.CreateCommand(_SQL, _ActiveConnection, CommandTimeout)
            If Not _SelectCommand Is Nothing AndAlso _SelectCommand.CommandText <> _SQL Then
                ' Commands built for a different query do not fit this one.
                Me.InsertCommand = Nothing
                Me.UpdateCommand = Nothing
                Me.DeleteCommand = Nothing
            End If
            ' Set through the property so the previous select command is disposed.
            Me.SelectCommand = cmd
            If Not params Is Nothing AndAlso params.Length > 0 Then
                cmd.Parameters.AddRange(params)
            End If
            If _ActiveConnection.State <> ConnectionState.Open Then
                _ActiveConnection.Open()
            End If
            If CursorType = enumCursorType.Dynamic Then
                da = _Database.Provider.CreateDataAdapter(_SelectCommand)
                Dim ds As DataSet = New DataSet(Me.GetType.Name)
                da.Fill(ds)
                If ds.Tables.Count > 0 Then
                    _Table = ds.Tables(0)
                    ' Detach the table from the fill DataSet. Update later adds it to a fresh
                    ' DataSet, which fails while the table still belongs to this one.
                    ds.Tables.RemoveAt(0)
                Else
                    _Table = New DataTable
                End If
                'close and dispose when not updatable
                _ActiveConnection.Close()
                ' The connection is disposed unless Updatable is True. Update reopens this same
                ' connection object, so an updatable open is needed before saving.
                If Not Updatable Then
                    _ActiveConnection.Dispose()
                End If
                ' With zero rows the table is kept but _IsOpen stays False, because Close cleared
                ' it. EOF and BOF are True, RecordCount is 0, field reads return Nothing, and
                ' AddNew reopens the recordset.
                If _Table.DefaultView.Count > 0 Then
                    _IsOpen = True
                    MoveFirst()
                End If
            ElseIf CursorType = enumCursorType.Firehose Then
                ' The reader keeps the connection busy until the reader is closed. With
                ' CommandBehavior.Default, closing the reader does not close the connection.
                _Reader = cmd.ExecuteReader(CommandBehavior.Default)
                ' The reader is left on the first row. A result with no rows opens as closed, so
                ' EOF is True at once.
                _IsOpen = _Reader.Read()
            End If
            If Not da Is Nothing Then
                da.Dispose()
            End If
            ' Counted once for each Open that reaches the database, whichever cursor type is used.
            _Database.RegisterDatabaseHit()
            OnOpened()
        End Sub

        Friend Function ContainsColumn(ByVal ColumnName As String) As Boolean
            ' Returns False when closed, since the function then ends without a Return. Firehose
            ' cursors raise an exception instead.
            If IsOpen Then
                If CursorType = enumCursorType.Dynamic Then
                    Return _Table.Columns.Contains(ColumnName)
                ElseIf CursorType = enumCursorType.Firehose Then
                    Throw New Exception("ContainsColumn operation not supported on firehose cursors.")
                End If
            End If
        End Function

        Friend Function GetColumnValue(ByVal ColumnName As String) As Object
            If IsOpen Then
                ' The dynamic path checks the name first to give a clearer message. A firehose
                ' read goes straight to the reader, which must still be on a row. When closed, the
                ' result is Nothing.
                If CursorType = enumCursorType.Dynamic Then
                    If Not ContainsColumn(ColumnName) Then
                        Throw New Exception("Column """ & ColumnName & """ value cannot be retrieved because it is not contained in the column collection.")
                    Else
                        Return _Table.DefaultView.Item(_CurrentRecord)(ColumnName)
                    End If
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return _Reader(ColumnName)
                End If
            End If
            Return Nothing
            Select Case HandleError(Err, True)
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
            Return Nothing
        End Function

        Friend Function GetColumnName(ByVal ColumnName As String) As String
            If IsOpen Then
                If CursorType = enumCursorType.Dynamic Then
                    Return _Table.Columns.Item(ColumnName).ColumnName
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return _Reader.GetName(_Reader.GetOrdinal(ColumnName))
                End If
            End If
            Return Nothing
            Select Case HandleError(Err, True)
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
            Return Nothing
        End Function

        Friend Function GetColumnName(ByVal Index As Integer) As String
            If IsOpen Then
                If CursorType = enumCursorType.Dynamic Then
                    Return _Table.Columns.Item(Index).ColumnName
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return _Reader.GetName(Index)
                End If
            End If
            Return Nothing
            Select Case HandleError(Err, True)
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
            Return Nothing
        End Function

        Friend Function GetColumnType(ByVal ColumnName As String) As Type
            If IsOpen Then
                If CursorType = enumCursorType.Dynamic Then
                    Return _Table.Columns(ColumnName).DataType
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return _Reader.GetFieldType(_Reader.GetOrdinal(ColumnName))
                End If
            End If
            Return Nothing
            Select Case HandleError(Err, True)
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
            Return Nothing
        End Function

        Friend Function GetColumnType(ByVal Index As Integer) As Type
            If IsOpen Then
                If CursorType = enumCursorType.Dynamic Then
                    Return _Table.Columns(Index).DataType
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return _Reader.GetFieldType(Index)
                End If
            End If
            Return Nothing
            Select Case HandleError(Err, True)
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
            Return Nothing
        End Function

        Friend Sub AddColumn(ByVal ColumnName As String, ByVal DataType As Type)
            _Table.Columns.Add(ColumnName, DataType)
        End Sub

        Friend Function GetColumnCount() As Integer
            ' HandleError decides what happens. Retry runs the failing statement again, Ignore
            ' goes on with the next one, and any other answer returns Nothing, which is 0 for an
            ' Integer.
            On Error GoTo L0
            If IsOpen Then
                If CursorType = enumCursorType.Dynamic Then
                    Return _Table.Columns.Count
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return _Reader.FieldCount
                End If
                Exit Function
            Else
                Return 0
            End If
L0:
            Select Case HandleError(Err, True)
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
            Return Nothing
        End Function

        Friend Sub SetColumnValue(ByVal ColumnName As String, ByVal Value As Object)
            If CursorType <> enumCursorType.Dynamic Then
                Throw New Exception("You cannot set column values on a non-dynamic recordset.")
            End If
            If IsOpen Then
                If Not ContainsColumn(ColumnName) Then
                    Throw New Exception("Column """ & ColumnName & """ value cannot be set because it is not contained in the column collection.")
                Else
                    Dim dt As Type = _Table.Columns(ColumnName).DataType
                    ' Conversions are chosen from the column's DataType together with the value's
                    ' runtime type. A string written to a Guid column must parse as a Guid, or a
                    ' FormatException is raised.
                    If dt.Equals(GetType(System.Guid)) AndAlso TypeOf (Value) Is String Then
                        Value = New System.Guid(CStr(Value))
                    ElseIf dt.Equals(GetType(Byte)) AndAlso TypeOf (Value) Is Boolean Then
                        Value = DataHelpers.Iif2(Of Byte)(CBool(Value), 1, 0)
                    ElseIf TypeOf (Value) Is Boolean AndAlso Not IsNothing(Value) Then
                        ' In VB, CInt(True) is -1 and CInt(False) is 0. A Boolean written to a
                        ' column that is not Byte is therefore stored as -1 or 0, while Byte
                        ' columns get 1 or 0 from the branch above.
                        Value = CInt(Value)
                    ElseIf TypeOf (Value) Is Date Then
                        If NullHandler.IsNullDate(CDate(Value)) Then
                            ' FromOADate(0) is the OLE Automation base date, so null dates are
                            ' written as that date rather than as DBNull.
                            Value = System.DateTime.FromOADate(0)
                        ElseIf Not IsNothing(Value) AndAlso CType(Value, System.DateTime).Date.Equals(New System.DateTime(1, 1, 1)) Then
                            'Allow for SQL Server time only values to be input into the date column
                            Value = DataHelpers.ParamTimeValue(CDate(Value))
                        End If
                    End If
                    ' Writes go through the view row at _CurrentRecord, so a current row is
                    ' required. At BOF or EOF the view indexer throws.
                    _Table.DefaultView.Item(_CurrentRecord)(ColumnName) = Value
                End If
                Exit Sub
                Select Case HandleError(Err, True)
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Ignore
                        Resume Next
                End Select
            End If
        End Sub

        Friend Function GetColumnValue(ByVal ColumnIndex As Integer) As Object
            If IsOpen Then
                If CursorType = enumCursorType.Dynamic Then
                    Return _Table.DefaultView.Item(_CurrentRecord)(ColumnIndex)
                ElseIf CursorType = enumCursorType.Firehose Then
                    Return _Reader(ColumnIndex)
                End If
            End If
            Return Nothing
            Select Case HandleError(Err, True)
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
            Return Nothing
        End Function

        Friend Sub SetColumnValue(ByVal ColumnIndex As Integer, ByVal Value As Object)
            If CursorType <> enumCursorType.Dynamic Then
                Throw New Exception("You cannot set column values on a non-dynamic recordset.")
            End If
            If IsOpen Then
                ' Unlike the name overload, there is no column check here; a bad index throws from
                ' the Columns collection.
                Dim dt As Type = _Table.Columns(ColumnIndex).DataType
                If dt.Equals(GetType(System.Guid)) AndAlso TypeOf (Value) Is String Then
                    Value = New System.Guid(CStr(Value))
                ElseIf dt.Equals(GetType(Byte)) AndAlso TypeOf (Value) Is Boolean Then
                    Value = DataHelpers.Iif2(Of Byte)(CBool(Value), 1, 0)
                ElseIf TypeOf (Value) Is Boolean AndAlso Not IsNothing(Value) Then
                    Value = CInt(Value)
                ElseIf TypeOf (Value) Is Date Then
                    If NullHandler.IsNullDate(CDate(Value)) Then
                        Value = System.DateTime.FromOADate(0)
                    ElseIf Not IsNothing(Value) AndAlso CType(Value, System.DateTime).Date.Equals(New System.DateTime(1, 1, 1)) Then
                        'Allow for SQL Server time only values to be input into the date column
                        Value = DataHelpers.ParamTimeValue(CDate(Value))
                    End If
                End If
                _Table.DefaultView.Item(_CurrentRecord)(ColumnIndex) = Value
                Exit Sub
                Select Case HandleError(Err, True)
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Ignore
                        Resume Next
                End Select
            End If
        End Sub

        ''' <summary> Moves to the next record.  Use this method if the cursor is of the Firehose type </summary>
        Public Sub MoveNext()
            If IsOpen Then
                ' Because EOF is also True at -1, MoveNext cannot step off the before-first
                ' position; MoveFirst is needed for that.
                If EOF Then Exit Sub
                If CursorType = enumCursorType.Dynamic Then
                    CurrentRecord = CurrentRecord + 1
                ElseIf CursorType = enumCursorType.Firehose Then
                    ' Read's result becomes the open flag. After the last row, IsOpen and EOF flip
                    ' and the reader is closed, which under CommandBehavior.Default leaves the
                    ' connection open. CurrentRecord still counts rows, which raises
                    ' CursorPositionChanged.
                    _IsOpen = _Reader.Read
                    CurrentRecord = CurrentRecord + 1
                    If Not IsOpen Then
                        _Reader.Close()
                    End If
                End If
            End If
        End Sub

        ''' <summary> Moves to the previous record.  Only for dynamic cursors </summary>
        Public Sub MovePrevious()
            If CursorType = enumCursorType.Dynamic Then
                If BOF Then Exit Sub
                ' From row 0 this steps to -1, where BOF is True and further calls stop.
                CurrentRecord = CurrentRecord - 1
            ElseIf CursorType = enumCursorType.Firehose Then
                Throw New Exception("Forward-only recordset cursors do not support MovePrevious()")
            End If
        End Sub

        ''' <summary> Moves to the first record in the recordset with a dynamic cursor </summary>
        Public Sub MoveFirst()
            If CursorType = enumCursorType.Dynamic Then
                If IsOpen AndAlso _Table.DefaultView.Count > 0 Then
                    CurrentRecord = 0
                Else
                    CurrentRecord = -1
                End If
            ElseIf CursorType = enumCursorType.Firehose Then
                Throw New Exception("Forward-only recordset cursors do not support MoveFirst()")
            End If
        End Sub

        ''' <summary> Moves to the last record in the recordset with a dynamic cursor </summary>
        Public Sub MoveLast()
            If CursorType = enumCursorType.Dynamic Then
                If IsOpen AndAlso _Table.DefaultView.Count > 0 Then
                    CurrentRecord = RecordCount - 1
                Else
                    CurrentRecord = -1
                End If
            ElseIf CursorType = enumCursorType.Firehose Then
                Throw New Exception("Forward-only recordset cursors do not support MoveLast()")
            End If
        End Sub

        ''' <summary> Closes the recordset.  Also closes the DataReader object if the recordset is created from a data reader </summary>
        Public Sub Close()
            ' Disposes the table, including one the caller passed to Open or to the DataTable
            ' property. The connection is left as it is, and the reader is closed but its
            ' reference is kept.
            _IsOpen = False
            If Not _Table Is Nothing Then
                _Table.Dispose()
                _Table = Nothing
            End If
            If Not _Reader Is Nothing Then
                If Not _Reader.IsClosed Then
                    _Reader.Close()
                End If
            End If
            OnClosed()
        End Sub

        ''' <summary> Allows usage of for-each pattern on the recordset </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Enumerates the view's DataRowView items, honouring Filter and Sort. A closed
            ' recordset, such as one whose query returned no rows, enumerates nothing.
            If IsOpen Then
                Return _Table.DefaultView.GetEnumerator
            Else
                Return New Object() {}.GetEnumerator
            End If
        End Function

        ''' <summary> Required part of IListSource implementation.  Returns false always </summary>
        Public ReadOnly Property ContainsListCollection() As Boolean Implements System.ComponentModel.IListSource.ContainsListCollection
            Get
                Return False
            End Get
        End Property

        ''' <summary> Gets the recordset where the columns are treated as properties and the rows as instances of those properties </summary>
        Public Function GetList() As System.Collections.IList Implements System.ComponentModel.IListSource.GetList
            ' Binding goes through DefaultView, so Filter and Sort also shape what bound controls
            ' show.
            If IsOpen Then
                Return _Table.DefaultView
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' This constructor leaves the Database unset, so only the DataTable, DataView and empty
        ''' in-memory opens work.
        ''' </summary>
        Public Sub New()
            'will return an error if called anyway as no connection, database, collection, or table object to point to. 
            'that is why these methods are declared Friend.  
            _CurrentRecord = -1
            _IsOpen = False
            _CursorType = enumCursorType.Dynamic 'default  
        End Sub

        Public Sub New(ByVal db As Database)
            MyBase.New()
            _Fields = New FieldCollection(Me)
            _Database = db
        End Sub

        Public Class FieldCollection
            Private _Parent As Recordset

            Public Sub Append(ByVal ColumnName As String, ByVal DataType As System.Type)
                _Parent.AddColumn(ColumnName, DataType)
            End Sub

            Public Function Contains(ByVal ColumnName As String) As Boolean
                Return _Parent.ContainsColumn(ColumnName)
            End Function

            Friend Sub New(ByVal Parent As Recordset)
                _Parent = Parent
            End Sub

            Public ReadOnly Property Count() As Integer
                Get
                    Return _Parent.GetColumnCount
                End Get
            End Property

            Default Public ReadOnly Property Item(ByVal Key As String) As Misario.Utility.Data.Recordset.Field
                Get
                    ' Each access builds a new Field holding only the parent and the key. Reads
                    ' and writes through it apply to whichever row is current when they happen,
                    ' not the row that was current when the Field was obtained.
                    Return New Field(_Parent, Key)
                End Get
            End Property

            Default Public ReadOnly Property Item(ByVal Index As Integer) As Misario.Utility.Data.Recordset.Field
                Get
                    Return New Field(_Parent, Index)
                End Get
            End Property
        End Class

#Region " Field Class Definition "

        Public Class Field
            Private _Value As Object
            Private _Parent As Recordset
            Private _Key As String = ""
            Private _Index As Integer = -1

            ''' <summary> Returns the data type for this field </summary>
            Public ReadOnly Property DataType() As Type
                Get
                    If _Index > -1 Then
                        Return _Parent.GetColumnType(_Index)
                    Else
                        Return _Parent.GetColumnType(_Key)
                    End If
                End Get
            End Property

            ''' <summary> Returns the name of this column </summary>
            Public ReadOnly Property Name() As String
                Get
                    If _Index > -1 Then
                        Return _Parent.GetColumnName(_Index)
                    Else
                        Return _Parent.GetColumnName(_Key)
                    End If
                End Get
            End Property

            ''' <summary> Gets/Sets the underlying value of this field directly </summary>
            Public Overloads Property Value() As Object
                Get
                    Dim o As Object
                    If _Index > -1 Then
                        o = _Parent.GetColumnValue(_Index)
                    Else
                        o = _Parent.GetColumnValue(_Key)
                    End If
                    ' A Guid column does not come back as a Guid. The value is its upper-case text
                    ' passed through DataHelpers.InsertGUID.
                    If TypeOf o Is System.Guid Then
                        Return DataHelpers.InsertGUID(o.ToString.ToUpper)
                    Else
                        Return o
                        Select Case HandleError(Err, True)
                            Case MsgBoxResult.Retry
                                Resume
                            Case MsgBoxResult.Ignore
                                Resume Next
                        End Select
                    End If
                End Get
                Set(ByVal value As Object)
                    If _Index > -1 Then
                        _Parent.SetColumnValue(_Index, value)
                    Else
                        _Parent.SetColumnValue(_Key, value)
                        Exit Property
                        Select Case HandleError(Err, True)
                            Case MsgBoxResult.Retry
                                Resume
                            Case MsgBoxResult.Ignore
                                Resume Next
                        End Select
                    End If
                End Set
            End Property

            ''' <summary> Returns a boolean value indicating if the current value for this field is a null value </summary>
            Public ReadOnly Property IsDBNull() As Boolean
                Get
                    Return NullHandler.IsDBNull(Me)
                End Get
            End Property

            Public ReadOnly Property ValueStream() As System.IO.Stream
                Get
                    'Get value, assume it's a byte array, convert it to a byte array and build a stream
                    'This is an unfortunate workaround because bind variables don't support the 
                    'passing in of a stream.  Plus this is the only way to get image stuff out
                    'of an Access database since the image class won't read the row data
                    Dim o As Object = Value
                    ' Returns Nothing rather than an empty stream for null or non-binary values.
                    ' An array that is not Byte() also gives Nothing.
                    Dim s As System.IO.Stream = Nothing
                    Try
                        Dim dat() As Byte = New Byte() {}
                        If (Not IsDBNull) AndAlso TypeOf (o) Is Array Then
                            dat = CType(o, Byte())
                            s = New System.IO.MemoryStream(dat)
                        End If
                    Catch ex As Exception
                    End Try
                    Return s
                End Get
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a string </summary>
            Public ReadOnly Property ValueStr() As String
                Get
                    Return NullHandler.FixNullStr(Me)
                End Get
            End Property

            ''' <summary> Gets/sets the underlying value of this field as an Int32 </summary>
            Public ReadOnly Property ValueInt32() As Integer
                Get
                    Return NullHandler.FixNullInt32(Me)
                End Get
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a UInt64 </summary>
            Public Property ValueUInt64() As ULong
                Get
                    Dim b() As Byte = ValueBinary
                    Dim i As ULong = 0
                    ' Only an 8-byte value decodes; null, shorter or longer arrays give 0.
                    ' BitConverter uses machine byte order, so 1 is stored as 01 00 00 00 00 00 00
                    ' 00 on little-endian machines. The setter writes all eight bytes, even for 0.
                    If Not b Is Nothing AndAlso b.Length = 8 Then
                        i = BitConverter.ToUInt64(b, 0)
                    End If
                    Return i
                End Get
                Set(ByVal value As ULong)
                    Me.Value = BitConverter.GetBytes(value)
                End Set
            End Property

            ''' <summary> Gets/sets the underlying value of this field as an Int64 </summary>
            Public ReadOnly Property ValueInt64() As Long
                Get
                    Return NullHandler.FixNullInt64(Me)
                End Get
            End Property

            ''' <summary> Produces a byte array for the field, decompressing the contents before returning the value </summary>
            ''' <remarks> Can be used to compress strings of long content or blob data </remarks>
            Public Property ValueBinaryComp() As Byte()
                Get
                    Return DataCompression.Decompress(ValueBinary)
                End Get
                Set(ByVal value As Byte())
                    ValueBinary = DataCompression.Compress(value)
                End Set
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a byte array </summary>
            Public Property ValueBinary() As Byte()
                Get
                    Dim o As Object = Value
                    Dim b() As Byte = New Byte() {}
                    Try
                        ' Null gives an empty array, not Nothing. The setter stores an empty or
                        ' Nothing array as DBNull, so both read back empty.
                        If (Not IsDBNull) AndAlso TypeOf (o) Is Array Then
                            b = CType(o, Byte())
                        End If
                    Catch ex As Exception
                    End Try
                    Return b
                End Get
                Set(ByVal value As Byte())
                    If Not IsNothing(value) AndAlso value.Length > 0 Then
                        Me.Value = value
                    Else
                        Me.Value = System.DBNull.Value
                    End If
                End Set
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a Color object in Ole Color format </summary>
            Public Property ValueOleColor() As Color
                Get
                    ' OLE colours are 0x00BBGGRR with no alpha, so Color.Red is stored as 255 and
                    ' reads back with full alpha.
                    Return ColorTranslator.FromOle(ValueInt32)
                End Get
                Set(ByVal value As Color)
                    If IsNothing(value) Then
                        value = Color.Transparent
                    End If
                    Me.Value = ColorTranslator.ToOle(value)
                End Set
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a Color object in Win32 Color Argb format </summary>
            Public Property ValueColor() As Color
                Get
                    ' ToArgb keeps the alpha byte, so Color.Red is stored as &HFFFF0000, which is
                    ' -65536 as an Int32. A stored 0 reads back as fully transparent black.
                    Return Color.FromArgb(ValueInt32)
                End Get
                Set(ByVal value As Color)
                    If IsNothing(value) Then
                        value = Color.Transparent
                    End If
                    Me.Value = value.ToArgb
                End Set
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a Decimal </summary>
            Public ReadOnly Property ValueDec() As Decimal
                Get
                    Return NullHandler.FixNullDec(Me)
                End Get
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a Single </summary>
            Public ReadOnly Property ValueSng() As Single
                Get
                    Return NullHandler.FixNullSng(Me)
                End Get
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a Boolean </summary>
            Public ReadOnly Property ValueBool() As Boolean
                Get
                    Return NullHandler.FixNullBool(Me)
                End Get
            End Property

            ''' <summary> Gets/sets the underlying value of this field as an unsigned byte </summary>
            Public ReadOnly Property ValueByte() As Byte
                Get
                    Return NullHandler.FixNullByte(Me)
                End Get
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a DateTime object </summary>
            Public ReadOnly Property ValueDate() As DateTime
                Get
                    Return NullHandler.FixNullDate(Me)
                End Get
            End Property

            ''' <summary> Gets/sets the value of this field as a date offset from the base date </summary>
            Public Property ValueOffsetDate(ByVal BaseDate As DateTime) As DateTime
                Get
                    If NullHandler.IsNullDate(BaseDate) Then BaseDate = NullHandler.NullDate
                    Dim i As Integer = ValueInt32
                    ' The field holds whole seconds from BaseDate, and a null BaseDate is replaced
                    ' by NullHandler.NullDate. For example, a time 01:30 after BaseDate is stored
                    ' as 5400.
                    Return DateAdd(DateInterval.Second, i, BaseDate)
                End Get
                Set(ByVal value As DateTime)
                    If NullHandler.IsNullDate(BaseDate) Then BaseDate = NullHandler.NullDate
                    ' DateDiff returns a Long. CInt raises OverflowException for spans beyond the
                    ' Int32 limit of 2,147,483,647 seconds, about 68 years either way.
                    Me.Value = CInt(DateDiff(DateInterval.Second, BaseDate, value))
                End Set
            End Property

            ''' <summary> Gets/sets the underlying value of this field as a 16-bit number </summary>
            Public ReadOnly Property ValueInt16() As Int16
                Get
                    Return NullHandler.FixNullInt16(Me)
                End Get
            End Property

            ''' <summary> Gets/sets the underlying value of this field as an Image object </summary>
            Public Property ValueImage() As Image
                Get
                    Dim o As Object = Value
                    Dim s As Stream
                    Dim i As Image = Nothing
                    Try
                        If (Not IsDBNull) AndAlso TypeOf (o) Is Array Then
                            Dim dat() As Byte = CType(o, Byte())
                            s = New MemoryStream(dat)
                            ' Image.FromStream needs its stream to stay open as long as the image
                            ' is used, so s is not closed here.
                            i = Image.FromStream(s)
                        End If
                    Catch ex As Exception
                    End Try
                    Return i
                End Get
                Set(ByVal value As Image)
                    Try
                        ' PNG is always written, so the original image format is not kept. Any
                        ' exception, including one from SetColumnValue, is passed on to the
                        ' caller.
                        If Not IsNothing(value) Then
                            Dim ms As New MemoryStream
                            value.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                            Me.Value = ms.ToArray
                            ms.Close()
                            ms.Dispose()
                        Else
                            Me.Value = DBNull.Value
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                End Set
            End Property

            ''' <summary> Gets/sets the underlying value of this field as an encrypted Image object </summary>
            Public Property ValueImageEnc() As Image
                Get
                    Dim o As Object = Value
                    Dim s As Stream
                    Dim i As Image = Nothing
                    Try
                        If (Not IsDBNull) AndAlso TypeOf (o) Is Array Then
                            Dim dat() As Byte = CType(o, Byte())
                            Dim crypt As New Misario.Utility.Crypto.DPDat
                            ' Decrypt before decoding, mirroring the setter, which encrypts the
                            ' PNG bytes.
                            dat = crypt.DecryptValue(dat)
                            s = New MemoryStream(dat)
                            i = Image.FromStream(s)
                        End If
                    Catch ex As Exception
                    End Try
                    Return i
                End Get
                Set(ByVal value As Image)
                    Try
                        If Not IsNothing(value) Then
                            Dim ms As New MemoryStream
                            value.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                            Dim dat As Byte() = ms.ToArray
                            Dim crypt As New Misario.Utility.Crypto.DPDat
                            Me.Value = crypt.EncryptValue(dat)
                            ms.Close()
                            ms.Dispose()
                        Else
                            Me.Value = DBNull.Value
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                End Set
            End Property

            ''' <summary> Gets/sets the underlying value of this field as an encrypted string </summary>
            Public Property ValueStrEnc() As String
                Get
                    Dim str As String = ValueStr
                    Try
                        ' Empty text is returned as stored. Text that fails to decode, such as a
                        ' value written without encryption, yields Nothing.
                        If Len(str) > 0 Then '9-18-08: emergency fix when decrypting length issue
                            Dim dat() As Byte = Convert.FromBase64String(str)
                            Dim crypt As New Misario.Utility.Crypto.DPDat
                            Dim utf8 As New System.Text.UTF8Encoding()
                            dat = crypt.DecryptValue(dat)
                            str = utf8.GetString(dat)
                            Return str
                        Else
                            Return str
                        End If
                    Catch ex As Exception
                    End Try
                    Return Nothing
                End Get
                Set(ByVal value As String)
                    Try
                        If Not IsNothing(value) AndAlso Len(value) > 0 Then '9-18-08: emergency fix when decrypting len issue
                            Dim crypt As New Misario.Utility.Crypto.DPDat
                            Dim utf8 As New System.Text.UTF8Encoding()
                            ' UTF-8 encodes every character; plain 7-bit text gives the same bytes
                            ' as ASCII.
                            Dim b() As Byte = utf8.GetBytes(value)
                            b = crypt.EncryptValue(b)
                            ' The stored value is Base64 text, about four characters for every
                            ' three encrypted bytes, so the column must hold strings.
                            Me.Value = Convert.ToBase64String(b)
                        Else
                            ' Empty text and Nothing are stored unencrypted, as given.
                            Me.Value = value
                        End If
                    Catch ex As Exception
                    End Try
                End Set
            End Property

            ''' <summary> Gets/sets and compresses the underlying value of this field as a string </summary>
            Public Property ValueStrComp() As String
                Get
                    Dim o As Object = Value
                    Dim s As String
                    Try
                        ' A null or non-binary value reads as "", but a decompression failure
                        ' yields Nothing.
                        If (Not IsDBNull) AndAlso TypeOf (o) Is Array Then
                            Dim b() As Byte = CType(o, Byte())
                            Dim ms As New MemoryStream(b)
                            Dim z As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress, True)
                            Dim utf8 As New System.Text.UTF8Encoding()
                            Dim outStream As New MemoryStream
                            z.CopyTo(outStream)
                            b = outStream.ToArray
                            z.Close()
                            z.Dispose()
                            ms.Dispose()
                            outStream.Dispose()
                            s = utf8.GetString(b)
                            Return s
                        Else
                            Return ""
                        End If
                    Catch ex As Exception
                    End Try
                    Return Nothing
                End Get
                Set(ByVal value As String)
                    Try
                        ' Empty text and Nothing are stored as DBNull, so both read back as "".
                        If Not IsNothing(value) AndAlso Len(value) > 0 Then
                            Dim utf8 As New System.Text.UTF8Encoding()
                            Dim b() As Byte = utf8.GetBytes(value)
                            Dim ms As New MemoryStream
                            Dim z As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress, True)
                            z.Write(b, 0, b.Length)
                            ' Closing the GZip stream writes the last compressed block and trailer
                            ' into ms, so it must come before ms.ToArray. The leaveOpen True given
                            ' at creation keeps ms open after this close.
                            z.Close()
                            z.Dispose()
                            b = ms.ToArray
                            ms.Dispose()
                            Me.Value = b
                        Else
                            Me.Value = DBNull.Value
                        End If
                    Catch ex As Exception
                    End Try
                End Set
            End Property

            Friend Sub New(ByVal Parent As Recordset, ByVal Index As Integer)
                _Index = Index
                _Parent = Parent
            End Sub

            Friend Sub New(ByVal Parent As Recordset, ByVal Key As String)
                _Key = Key
                _Parent = Parent
            End Sub
        End Class

#End Region

#Region " IDisposable Implementation "

        Private disposedValue As Boolean
        Public Sub Dispose() Implements IDisposable.Dispose
            ' A failure anywhere is swallowed and the instance is still marked as disposed, so
            ' later calls do nothing. Close runs only while IsOpen is True.
            If Not disposedValue Then
                Try
                    If IsOpen Then
                        Me.Close()
                    End If
                    If Not SelectCommand Is Nothing Then
                        SelectCommand.Dispose()
                        SelectCommand = Nothing
                    End If
                    If Not UpdateCommand Is Nothing Then
                        UpdateCommand.Dispose()
                        UpdateCommand = Nothing
                    End If
                    If Not InsertCommand Is Nothing Then
                        InsertCommand.Dispose()
                        InsertCommand = Nothing
                    End If
                    If Not DeleteCommand Is Nothing Then
                        DeleteCommand.Dispose()
                        DeleteCommand = Nothing
                    End If
                    If Not ActiveConnection Is Nothing Then
                        ActiveConnection.Dispose()
                        ActiveConnection = Nothing
                    End If
                    GC.SuppressFinalize(Me)
                Catch ex As Exception
                End Try
                disposedValue = True
            End If
        End Sub

#End Region

    End Class

End Namespace
