Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Recordset = Misario.Utility.Data.Recordset
Imports Misario.Utility.Data.Providers
Imports System.Security
Imports System.Security.Cryptography
Imports System.Reflection

Namespace Data

    ''' <summary>
    ''' Wraps one provider and sends every recordset, table and statement through it. Every member
    ''' uses _Provider without a null check.
    ''' </summary>
    Public Class Database

        Private _ComputerName As String = ""

        'Turns the tracing of SQL Statements on and off.
        Private _TraceEnabled As Boolean = False
        ''' <summary>
        ''' Upper bound on the entries kept in _SQLTrace.
        ''' </summary>
        Private Const MAX_SQL_TRACE_STACK As Integer = 500

        'If trace is enabled, this stack holds information about up to 500 SQL Statements
        Public Structure SQLTraceInfo
            Public [Date] As Date
            Public SQLFunction As String
            Public [Module] As String
            Public Procedure As String
            Public SQL As String

            Public Sub New(ByVal sSQLFunction As String, ByVal sModule As String, ByVal sProcedure As String, ByVal sSQL As String)
                [Date] = DataHelpers.DateNow()
                SQLFunction = sSQLFunction
                [Module] = sModule
                Procedure = sProcedure
                SQL = sSQL
            End Sub
        End Structure

        Public Delegate Sub DataEventHandler(ByVal sender As Object, ByVal e As DataEventArgs)
        Public Delegate Sub TraceEventHandler(ByVal sender As Object, ByVal e As Database.SQLTraceInfo)


        Private _SQLTrace As New Stack(MAX_SQL_TRACE_STACK)

        'Counts how many times the database has been hit.
        Private _HitCount As Long = 0
        Public Event DatabaseHit As EventHandler
        Protected Overridable Sub OnDatabaseHit()
            RaiseEvent DatabaseHit(Me, New EventArgs())
        End Sub

        Public Event BeforeSQLExecuted As TraceEventHandler
        Protected Overridable Sub OnBeforeSQLExecuted(ByVal SQLFunction As String, ByVal ModuleName As String, ByVal ProcedureName As String, ByVal SQL As String)

            Dim objTraceInfo As New SQLTraceInfo(SQLFunction, ModuleName, ProcedureName, SQL)
            If _SQLTrace IsNot Nothing Then
                ' Push first and trim afterwards, so Count is never above MAX_SQL_TRACE_STACK once
                ' this returns.
                _SQLTrace.Push(objTraceInfo)

                'Status of the trace should be limited to MAX_SQL_TRACE_STACK positions or size. 
                'Sometimes if procedure is executing for hours, this stack takes all the available memory from the Garbage collector
                'and the OutofMemory Exception is raised and the program terminates unexpectdly.
                If _SQLTrace.Count > MAX_SQL_TRACE_STACK Then
                    _SQLTrace.Pop()
                End If
            End If

            ' Raised even when the stack is Nothing. Listeners get the SQL as it was before the
            ' trace markers are appended.
            RaiseEvent BeforeSQLExecuted(Me, objTraceInfo)
        End Sub


        Public Event OpenRecordsetStarted As DataEventHandler
        Protected Overridable Sub OnOpenRecordsetStarted(ByVal sender As Object, ByVal sInstanceID As String, ByVal sSQL As String)
            RaiseEvent OpenRecordsetStarted(sender, New DataEventArgs(sInstanceID, sSQL))
        End Sub

        Public Event OpenRecordsetCompleted As DataEventHandler
        Protected Overridable Sub OnOpenRecordsetCompleted(ByVal sender As Object, ByVal sInstanceID As String)
            RaiseEvent OpenRecordsetCompleted(sender, New DataEventArgs(sInstanceID))
        End Sub

        Public Event OpenConnectionStarted As DataEventHandler
        Protected Overridable Sub OnOpenConnectionStarted(ByVal sender As Object, ByVal sInstanceID As String)
            RaiseEvent OpenConnectionStarted(sender, New DataEventArgs(sInstanceID))
        End Sub

        Public Event OpenConnectionCompleted As DataEventHandler
        Protected Overridable Sub OnOpenConnectionCompleted(ByVal sender As Object, ByVal sInstanceID As String)
            RaiseEvent OpenConnectionCompleted(sender, New DataEventArgs(sInstanceID))
        End Sub


        Private _Provider As DataProviderBase = Nothing
        Public ReadOnly Property Provider() As DataProviderBase
            Get
                Return _Provider
            End Get
        End Property


        ''' <summary>
        ''' Private so that no instance can exist without a provider.
        ''' </summary>
        Private Sub New()
        End Sub


        Public Sub New(ByVal provider As DataProviderBase)
            Me.New()
            _Provider = provider
        End Sub


        ''' <summary>
        ''' The parsed parts are kept by the provider; this instance stores no copy of the string.
        ''' </summary>
        Public Sub New(ByVal provider As DataProviderBase, ByVal sConnectionString As String)
            Me.New(provider)

            'Parse the connection string and get all its components.
            _Provider.ConnectionString.Parse(sConnectionString)
        End Sub


        Public Sub New(ByVal provider As DataProviderBase, ByVal sServerName As String, ByVal sDatabaseName As String, ByVal sUserName As String, ByVal sPassword As String)
            Me.New(provider)
            _Provider.SetConnectionInfo(sServerName, sDatabaseName, sUserName, sPassword)
        End Sub


        ''' <summary>
        ''' A new GUID per call ties the Started and Completed events of one connection together.
        ''' The caller owns the returned connection and must dispose it.
        ''' </summary>
        Public Function GetConnection() As DbConnection
            Dim sInstanceID As String = System.Guid.NewGuid.ToString
            OnOpenConnectionStarted(Me, sInstanceID)
            Dim connRet As DbConnection = _Provider.CreateConnection
            OnOpenConnectionCompleted(Me, sInstanceID)
            Return connRet
        End Function

        Private Function OpenRecordset(ByVal sSQL As String, Optional ByVal params As QueryParameters = Nothing) As Recordset
            ' -1 becomes the 300-second default below; the cursor is Dynamic and not updatable.
            Return OpenRecordset(sSQL, -1, enumCursorType.Dynamic, False, params)
        End Function

        Private Function OpenRecordset(ByVal sSQL As String, ByVal CommandTimeout As Integer, ByVal CursorType As enumCursorType, ByVal Updatable As Boolean, Optional ByVal params As QueryParameters = Nothing) As Recordset

            ' The connection is handed to the recordset and not disposed here, so it lives as long
            ' as the recordset does. Release both through CloseRecordset.
            Dim rsRet As New Recordset(Me)
            Dim oCnx As DbConnection = GetConnection()
            Dim oParams As DbParameter() = Nothing

            'If the commandtimeout is negative, then use the default value = 300.
            If CommandTimeout < 0 Then CommandTimeout = 300

            'Add infomration about which procedure is trying to open this recordset.
            'And increase the hit count
            sSQL = AddTraceInfoToSQL(sSQL)

            ' Parameters are converted only when given; otherwise Nothing is passed on to Open.
            If params IsNot Nothing Then
                oParams = _Provider.ToParameters(params)
            End If

            ' The sender is the recordset, not this instance, and the SQL already carries any
            ' trace markers.
            OnOpenRecordsetStarted(rsRet, rsRet.InstanceID, sSQL)

            'Open the recordset
            rsRet.Open(sSQL, oCnx, CommandTimeout, CursorType, Updatable, oParams)

            OnOpenRecordsetCompleted(rsRet, rsRet.InstanceID)

            Return rsRet
        End Function

        Public Function OpenUpdatableRecordset(ByVal sSQL As String, Optional ByVal params As QueryParameters = Nothing) As Recordset
            ' A timeout of 0 is not negative, so OpenRecordset keeps it as 0 instead of
            ' substituting 300.
            Return OpenUpdatableRecordset(sSQL, 0, params)
        End Function

        Public Function OpenUpdatableRecordset(ByVal sSQL As String, ByVal CommandTimeout As Integer, Optional ByVal params As QueryParameters = Nothing) As Recordset
            Return OpenRecordset(sSQL, CommandTimeout, enumCursorType.Dynamic, True, params)
        End Function

        Public Function OpenReadOnlyRecordset(ByVal sSQL As String, Optional ByVal params As QueryParameters = Nothing) As Recordset
            ' Same as the overload below with a timeout of -1, which becomes 300.
            Return OpenRecordset(sSQL, params)
        End Function

        Public Function OpenReadOnlyRecordset(ByVal sSQL As String, ByVal CommandTimeout As Integer, Optional ByVal params As QueryParameters = Nothing) As Recordset
            Return OpenRecordset(sSQL, CommandTimeout, enumCursorType.Dynamic, False, params)
        End Function


        'The purpose of this method is to open a recordset to do all the proccessing offline with datatables.
        Public Function OpenDataTable(ByVal sSQL As String) As System.Data.DataTable
            ' -1 goes straight to CreateCommand; this path has no 300-second substitution.
            Return OpenDataTable(sSQL, -1, Nothing)
        End Function

        Public Function OpenDataTable(ByVal sSQL As String, ByVal CommandTimeout As Integer) As System.Data.DataTable
            Return OpenDataTable(sSQL, CommandTimeout, Nothing)
        End Function

        ''' <summary>
        ''' Returns only the first result set and never Nothing: with no result set an empty table
        ''' comes back. Adapter, command and connection are disposed here on every path.
        ''' </summary>
        Public Function OpenDataTable(ByVal sSQL As String, ByVal CommandTimeout As Integer, ByVal InfoMessageHandler As SqlInfoMessageEventHandler) As System.Data.DataTable

            Dim oCnx As DbConnection = Nothing
            Dim da As DataAdapter = Nothing
            Dim cm As DbCommand = Nothing
            Dim dt As DataTable = Nothing

            Try

                'Get a connection.
                oCnx = GetConnection()

                'Add tracing information.
                sSQL = AddTraceInfoToSQL(sSQL)

                'Create the command.
                cm = _Provider.CreateCommand(sSQL, oCnx, CommandTimeout)

                If InfoMessageHandler IsNot Nothing Then
                    'This only works for SQLServer, DB2 and ORACLE are no supported yet.
                    If _Provider.Type = enumDataProviderType.SqlServer Then
                        ' The cast holds only for SqlServer providers. The RemoveHandler in
                        ' Finally uses the same test and must stay in step with this one.
                        AddHandler DirectCast(oCnx, SqlConnection).InfoMessage, InfoMessageHandler
                    End If
                End If

                'Create a new data set.
                Dim ds As New DataSet

                'Create the data adapter.
                da = _Provider.CreateDataAdapter(cm)

                'Fill the dataset.
                da.Fill(ds)

                'Grab the first datatable.
                If ds.Tables.Count > 0 Then
                    dt = ds.Tables(0)
                Else
                    dt = New DataTable
                End If

                'Close the connection
                oCnx.Close()

                Return dt

            Catch ex As Exception
                Throw ex

            Finally

                If da IsNot Nothing Then da.Dispose()
                If cm IsNot Nothing Then cm.Dispose()
                If oCnx IsNot Nothing Then

                    If InfoMessageHandler IsNot Nothing Then
                        'This only works for SQLServer, DB2 and ORACLE are no supported yet.
                        If _Provider.Type = enumDataProviderType.SqlServer Then
                            RemoveHandler DirectCast(oCnx, SqlConnection).InfoMessage, InfoMessageHandler
                        End If
                    End If

                    oCnx.Dispose()
                End If

                ' This runs in Finally, so failed fills are counted as hits too.
                RegisterDatabaseHit()
            End Try

        End Function


        Private Function AddTraceInfoToSQL(ByVal sSQL As String, ByVal ModuleName As String, ByVal ProcedureName As String, ByVal SQLFunction As String, ByVal ComputerName As String) As String


            'Raise the BeforeSQLExecuted event. We need to do it before using the ComputerName or 
            'its length. 
            OnBeforeSQLExecuted(SQLFunction, ModuleName, ProcedureName, sSQL)

            sSQL = sSQL & " //*~~" & ComputerName & "~~*//"
            sSQL = sSQL & " //*^^@" & SQLFunction & "@^^" & ModuleName & "::" & ProcedureName & "^^^*//"

            Return sSQL
        End Function

        Private Function AddTraceInfoToSQL(ByVal sSQL As String) As String
            Dim st As StackTrace

            ' With tracing off the SQL comes back unchanged, and no BeforeSQLExecuted event or
            ' trace entry is made.
            If Not _TraceEnabled Then
                Return sSQL
            End If

            Try
                'Get the stack information.
                st = New StackTrace(False)

                Dim sSQLFunction As String = ""
                Dim sModule As String = ""
                Dim sProcedure As String = ""


                ' Frame 0 is this method, frame 1 the Database method that called it, and frame 2
                ' that method's caller. Calling this through another helper shifts the frames, and
                ' the helper's names are recorded instead.
                sSQLFunction = st.GetFrame(1).GetMethod.Name
                Dim method As MethodBase = st.GetFrame(2).GetMethod

                sModule = method.DeclaringType.Name
                sProcedure = method.Name

                Return AddTraceInfoToSQL(sSQL, sModule, sProcedure, sSQLFunction, _ComputerName)

            Catch ex As Exception
                ' Any failure while reading the stack leaves the SQL untraced rather than stopping
                ' the statement.
                Return sSQL
            End Try
        End Function


        ''' <summary>
        ''' CommandBehavior.CloseConnection closes the connection when the returned reader is
        ''' closed, so callers must close the reader. The hit is counted only after the reader has
        ''' opened.
        ''' </summary>
        Public Function ExecuteReader(ByVal sSQL As String, ByVal CommandTimeout As Integer) As DbDataReader
            Dim oRet As DbDataReader = Nothing

            'Add infomration about which procedure is trying to open this recordset.
            'And increase the hit count
            sSQL = AddTraceInfoToSQL(sSQL)

            'Create the command object.
            Dim oCm As DbCommand = _Provider.CreateCommand(sSQL, CommandTimeout)

            Try
                'Execute the function.
                oRet = oCm.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                If oCm.Connection IsNot Nothing Then oCm.Connection.Dispose()
                Throw
            Finally
                oCm.Dispose()
            End Try

            'Increase the count
            RegisterDatabaseHit()

            'Send back the dr.
            Return oRet
        End Function

        Public Function ExecuteReader(ByVal sSQL As String) As DbDataReader
            ' -1 is passed to CreateCommand unchanged.
            Return ExecuteReader(sSQL, -1)
        End Function

        ''' <summary>
        ''' Returns the first column of the first row, or Nothing when there are no rows. The hit is
        ''' counted only when execution succeeds.
        ''' </summary>
        Public Function ExecuteScalar(ByVal sSQL As String, ByVal CommandTimeout As Integer) As Object
            Dim oRet As Object = Nothing

            'Create the command object.
            Dim oCm As DbCommand = _Provider.CreateCommand(sSQL, CommandTimeout)

            'Add infomration about which procedure is trying to open this recordset.
            'And increase the hit count
            sSQL = AddTraceInfoToSQL(sSQL)

            Try
                'Execute the function.
                oRet = oCm.ExecuteScalar
            Finally
                'Close and destroy the command and the connection CreateCommand opened for it
                If oCm.Connection IsNot Nothing Then oCm.Connection.Dispose()
                oCm.Dispose()
            End Try

            'Increate the database count
            RegisterDatabaseHit()

            'Send back the dr.
            Return oRet
        End Function

        Public Function ExecuteScalar(ByVal sSQL As String) As Object
            Return ExecuteScalar(sSQL, -1)
        End Function


        ''' <summary>
        ''' Has SQL Server check the statement's syntax without running it. SET PARSEONLY is session
        ''' state, so all three commands must share oCnx. This is not counted as a database hit.
        ''' </summary>
        Public Sub ExecuteParseSQL(ByVal sSQL As String)

            Dim oCnx As DbConnection = Nothing
            Dim oCmd As DbCommand = Nothing

            Try
                'Add infomration about which procedure is trying to open this recordset.
                'And increase the hit count
                sSQL = AddTraceInfoToSQL(sSQL)

                'Get a connection.
                oCnx = GetConnection()

                'Set the Parseonly property to ON.
                oCmd = _Provider.CreateCommand("SET PARSEONLY ON", oCnx, -1)
                oCmd.ExecuteNonQuery()

                oCmd.Dispose()
                'Create the command object.
                oCmd = _Provider.CreateCommand(sSQL, oCnx, -1)

                'Execute the function.
                oCmd.ExecuteNonQuery()

                oCmd.Dispose()
                'Set the Parseonly property to OFF.
                oCmd = _Provider.CreateCommand("SET PARSEONLY OFF", oCnx, -1)
                ' Switched off before the connection is disposed, so the session does not stay in
                ' parse-only mode.
                oCmd.ExecuteNonQuery()

            Catch ex As Exception
                Throw ex

            Finally
                'Close and destroy the command
                If oCmd IsNot Nothing Then oCmd.Dispose()
                If oCnx IsNot Nothing Then oCnx.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Values are joined into the text, not bound: "usp_Load" with {"1", "'A'"} becomes
        ''' "usp_Load 1, 'A'". Each value must already be a valid SQL literal. No EXEC prefix is
        ''' added on this path.
        ''' </summary>
        Public Sub ExecuteStoredProc(ByVal sStoredProcName As String, ByVal Params() As String, ByRef RecordsAffected As Integer, ByVal CommandTimeout As Integer, ByVal InfoMessageHandler As SqlInfoMessageEventHandler)

            Dim sSQL As String = sStoredProcName

            If Params IsNot Nothing Then
                If Params.Length > 0 Then

                    Dim sParams As String = ""
                    For i As Integer = 0 To Params.Length - 1
                        If sParams IsNot Nothing Then
                            If sParams.Length > 0 Then
                                sParams = sParams & ", "
                            End If
                        End If

                        sParams = sParams & Params(i)
                    Next

                    sSQL = sSQL & " " & sParams
                End If
            End If

            ExecuteSQL(sSQL, RecordsAffected, CommandTimeout, InfoMessageHandler)
        End Sub

        'Procedure overloaded to enable parameterized SQL use in stored procedure execution
        Public Sub ExecuteStoredProc(ByVal sStoredProcName As String, ByVal params As QueryParameters, Optional ByRef RecordsAffected As Integer = Nothing, Optional CommandTimeout As Integer = Nothing, Optional InfoMessageHandler As SqlInfoMessageEventHandler = Nothing)
            ' Example: "usp_Load" with parameters named "@Id" and "@Name" becomes "EXEC usp_Load
            ' @Id, @Name". The names are only placeholders; the values travel as command
            ' parameters built from the same collection in ExecuteSQL.
            If Not sStoredProcName.StartsWith("EXEC ") Then
                sStoredProcName = "EXEC " & sStoredProcName
            End If

            If Not IsNothing(params) AndAlso params.Count > 0 Then
                sStoredProcName += " "
                For idx As Integer = 0 To params.Count - 1
                    If idx > 0 Then
                        sStoredProcName += ", "
                    End If
                    sStoredProcName += params(idx).Name
                Next
            End If

            ' Omitted optional arguments arrive as a timeout of 0 and a count of 0, not the -1
            ' timeout that the String() overloads pass.
            ExecuteSQL(sStoredProcName, RecordsAffected, CommandTimeout, InfoMessageHandler, params)
        End Sub
        
        Public Sub ExecuteStoredProc(ByVal sStoredProcName As String, ByVal Params() As String, ByRef RecordsAffected As Integer, ByVal CommandTimeout As Integer)
            ExecuteStoredProc(sStoredProcName, Params, RecordsAffected, CommandTimeout, Nothing)
        End Sub

        Public Sub ExecuteStoredProc(ByVal sStoredProcName As String, ByVal Params() As String, ByRef RecordsAffected As Integer)
            ExecuteStoredProc(sStoredProcName, Params, RecordsAffected, -1)
        End Sub

        Public Sub ExecuteStoredProc(ByVal sStoredProcName As String, ByVal Params() As String)
            Dim lRecordsAffected As Integer = 0
            ExecuteStoredProc(sStoredProcName, Params, lRecordsAffected)
        End Sub

        Public Sub ExecuteStoredProc(ByVal sStoredProcName As String)
            ' An empty array sends the bare procedure name.
            ExecuteStoredProc(sStoredProcName, New String() {})
        End Sub

        ''' <summary>
        ''' The hit is counted only after ExecuteNonQuery succeeds. RecordsAffected is
        ''' ExecuteNonQuery's result, which is -1 for statements such as SELECT.
        ''' </summary>
        Public Sub ExecuteSQL(ByVal sSQL As String, ByRef RecordsAffected As Integer, ByVal CommandTimeout As Integer, ByVal InfoMessageHandler As SqlInfoMessageEventHandler, Optional ByVal params As QueryParameters = Nothing)

            Dim oCnx As DbConnection = Nothing
            Dim oCmd As DbCommand = Nothing

            Try
                'Add infomration about which procedure is trying to open this recordset.
                'And increase the hit count
                sSQL = AddTraceInfoToSQL(sSQL)

                'Get a connection.
                oCnx = GetConnection()

                If InfoMessageHandler IsNot Nothing Then
                    'This only works for SQLServer, DB2 and ORACLE are no supported yet.
                    If _Provider.Type = enumDataProviderType.SqlServer Then
                        ' Must be matched by the RemoveHandler in Finally; both use the same
                        ' provider test.
                        AddHandler DirectCast(oCnx, SqlConnection).InfoMessage, InfoMessageHandler
                    End If
                End If

                'Create the command object.
                oCmd = _Provider.CreateCommand(sSQL, oCnx, CommandTimeout)

                If params IsNot Nothing Then
                    Dim queryParams As DbParameter() = _Provider.ToParameters(params)

                    ' An empty conversion adds nothing, so the command runs unparameterised.
                    If Not IsNothing(queryParams) AndAlso queryParams.Length > 0 Then
                        oCmd.Parameters.AddRange(queryParams)
                    End If
                End If

                RecordsAffected = oCmd.ExecuteNonQuery()

                'Close the connection
                oCnx.Close()

                'Increate the database count
                RegisterDatabaseHit()

            Catch ex As Exception
                Throw ex

            Finally

                'Close and destroy the command
                If oCmd IsNot Nothing Then oCmd.Dispose()
                If oCnx IsNot Nothing Then

                    If InfoMessageHandler IsNot Nothing Then
                        'This only works for SQLServer. DB2 and ORACLE are no supported yet.
                        If _Provider.Type = enumDataProviderType.SqlServer Then
                            RemoveHandler DirectCast(oCnx, SqlConnection).InfoMessage, InfoMessageHandler
                        End If
                    End If

                    oCnx.Dispose()
                End If

            End Try

        End Sub

        Public Sub ExecuteSQL(ByVal sSQL As String, ByRef RecordsAffected As Integer, ByVal CommandTimeout As Integer, Optional ByVal params As QueryParameters = Nothing)
            ' A Nothing handler means no InfoMessage subscription.
            ExecuteSQL(sSQL, RecordsAffected, CommandTimeout, Nothing, params)
        End Sub

        Public Sub ExecuteSQL(ByVal sSQL As String, ByRef RecordsAffected As Integer, Optional ByVal params As QueryParameters = Nothing)
            ExecuteSQL(sSQL, RecordsAffected, -1, params)
        End Sub

        Public Sub ExecuteSQL(ByVal sSQL As String, Optional ByVal params As QueryParameters = Nothing)
            Dim lCount As Integer = 0
            ExecuteSQL(sSQL, lCount, params)
        End Sub

        ''' <summary>
        ''' Counting stops at Long.MaxValue so the increment cannot overflow, and from then on
        ''' DatabaseHit is no longer raised. Exceptions from DatabaseHit handlers are swallowed, so
        ''' a failing listener never fails the statement being counted.
        ''' </summary>
        Public Sub RegisterDatabaseHit()
            'Increate the database count
            Try
                If _HitCount < Long.MaxValue Then
                    _HitCount += 1
                    OnDatabaseHit()
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Nothing is ignored, and the result is always True.
        ''' </summary>
        Public Function CloseRecordset(ByVal rs As Recordset) As Boolean
            If Not rs Is Nothing Then
                rs.Dispose()
            End If

            Return True
        End Function

    End Class

End Namespace
