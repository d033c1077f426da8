' SQL Server provider built on SqlClient. Each command created without a connection opens a new
' SqlConnection from the inherited ConnectionString. The caller then owns that connection and must
' close it, as CreateDatabase and GetServerDateFormat do. The server's date order is read through
' DBCC USEROPTIONS and cached in a Shared field that every instance reuses when it builds date
' literals.
Imports System.Data.SqlClient
Imports Misario.Utility.Exceptions

Namespace Data.Providers

	Public Class SQLServerProvider
		Inherits DataProviderBase

		''' <summary>
		''' Shared: the first format found applies to every instance in the process, even when their
		''' connection strings differ.
		''' </summary>
		Private Shared _ServerDateFormat As String = ""

		Public Overrides Function CreateDatabase(ByVal DatabaseName As String) As Boolean
			Dim bSuccess As Boolean = False
			Dim cmd As SqlCommand = Nothing
			Try
				' Closing brackets are doubled so the name stays one bracketed identifier: a]b
				' becomes [a]]b]. Any error, such as an existing database, makes the function
				' return False.
				Dim ssql As String = "CREATE DATABASE [" & DatabaseName.Replace("]", "]]") & "]"
				cmd = CreateCommand(ssql)
				cmd.ExecuteNonQuery()
				bSuccess = True
			Catch
				bSuccess = False
			Finally
				If cmd IsNot Nothing Then
					cmd.Connection.Close()
					cmd.Dispose()
				End If
			End Try
			Return bSuccess
		End Function
		Public Overrides Function CreateConnection() As System.Data.Common.DbConnection
			' An empty or missing connection string raises ArgumentNullException; the connection
			' is handed back already open.
			If ConnectionString Is Nothing OrElse ConnectionString.Count = 0 Then Throw New ArgumentNullException("ConnectionString")
			Dim cn As SqlConnection = New SqlConnection(ConnectionString.ToString)
			cn.Open()
			Return cn
		End Function
		Public Overrides Function CreateDataAdapter(ByVal cmd As Common.DbCommand) As Common.DataAdapter
			Return New SqlDataAdapter(cmd)
		End Function
		Public Overrides Sub SetCrudCommands(ByVal da As Common.DataAdapter, ByVal InsertCommand As Common.DbCommand, ByVal SelectCommand As Common.DbCommand, ByVal UpdateCommand As Common.DbCommand, ByVal DeleteCommand As Common.DbCommand)
			' The casts raise InvalidCastException for any adapter that is not a SqlDataAdapter.
			CType(da, SqlDataAdapter).SelectCommand = SelectCommand
			CType(da, SqlDataAdapter).UpdateCommand = UpdateCommand
			CType(da, SqlDataAdapter).InsertCommand = InsertCommand
			CType(da, SqlDataAdapter).DeleteCommand = DeleteCommand
		End Sub
		Public Overrides Function CreateCommandBuilder(ByVal da As Common.DataAdapter) As System.Data.Common.DbCommandBuilder
			Return New SqlCommandBuilder(da)
		End Function
		Public Overrides Function CreateCommand(ByVal sSQL As String) As Common.DbCommand
			' -1 keeps SqlCommand's default timeout, because only positive values are applied.
			Return CreateCommand(sSQL, -1)
		End Function
		Public Overrides Function CreateCommand(ByVal sSQL As String, ByVal CommandTimeout As Integer) As System.Data.Common.DbCommand
			Dim cn As Common.DbConnection = CreateConnection()
			Return CreateCommand(sSQL, cn, CommandTimeout)
		End Function
		Public Overrides Function CreateCommand(ByVal sSQL As String, ByVal cn As System.Data.Common.DbConnection, ByVal CommandTimeout As Integer) As System.Data.Common.DbCommand
			Dim cmd As Common.DbCommand = New SqlCommand(sSQL, cn)
			If CommandTimeout > 0 Then
				cmd.CommandTimeout = CommandTimeout
			End If
			Return cmd
		End Function
		Protected Overrides Function GetServerDateFormat() As String
			' The cache stays empty when no usable row was found, so the query runs again on the
			' next call; meanwhile FormatDateString treats "" as month-day-year.
			If _ServerDateFormat.Length = 0 Then
				Dim dt As DataTable = Nothing
				Dim ds As New DataSet
				Dim SqlCmd As Common.DbCommand = CreateCommand("DBCC USEROPTIONS")
				Dim SqlCA As Common.DataAdapter = CreateDataAdapter(SqlCmd)
				SqlCA.Fill(ds)
				If ds.Tables.Count > 0 Then dt = ds.Tables(0)
				If Not dt Is Nothing Then

					For Each row As DataRow In dt.Rows
						' Column 0 holds the option name and column 1 its value; only a
						' three-letter value such as dmy is accepted, and it is upper-cased to
						' match FormatDateString's cases.
						If NullHandler.ToString(row(0)).ToUpper = "DATEFORMAT" AndAlso NullHandler.ToString(row(1)).Length = 3 Then
							_ServerDateFormat = NullHandler.ToString(row(1)).ToUpper
							Exit For
						End If
					Next
				End If
				SqlCmd.Connection.Close()
				SqlCmd.Dispose()
				SqlCA.Dispose()
				dt.Dispose()
			End If

			Return _ServerDateFormat
		End Function

		Public Overrides Function ToParameters(ByVal params As QueryParameters) As Common.DbParameter()
			' On an error, the answer from basErrors.HandleError decides what follows: Retry
			' reruns the failing statement, Ignore continues after it, and any other answer leaves
			' the function returning Nothing.
			On Error GoTo L1
			Dim oReturn As New List(Of Common.DbParameter)
			For Each p As QueryParameter In params
				oReturn.Add(ToParameter(p))
			Next
			Return oReturn.ToArray
			Exit Function
L1:
			Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
				Case MsgBoxResult.Retry
					Resume
				Case MsgBoxResult.Ignore
					Resume Next
			End Select
		End Function
		Public Overrides Function ToParameter(ByVal param As QueryParameter) As Common.DbParameter
			On Error GoTo L0
			Dim param2 As New SqlClient.SqlParameter(param.Name, param.Type)
			' param.Value has already mapped Nothing to DBNull.Value and GUID text to a Guid
			' before the value reaches SqlClient.
			param2.Value = param.Value
			' -1 is QueryParameter's "no size" value, which leaves the SqlParameter's own size in
			' place.
			If param.Size > -1 Then
				param2.Size = param.Size
			End If
			Return param2
			Exit Function
L0:
			Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
				Case MsgBoxResult.Retry
					Resume
				Case MsgBoxResult.Ignore
					Resume Next
			End Select
		End Function
		Public Sub New()
			MyBase.New(enumDataProviderType.SQLServer)
		End Sub
	End Class
End Namespace
