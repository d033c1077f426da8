' Base for database providers. It owns the connection settings and the provider type, and declares
' the factory methods each provider must supply for connections, commands, adapters and
' parameters. It also turns .NET values into SQL literal text. Date literals follow the order that
' GetServerDateFormat reports; subclasses override it to ask the server, and the base answer is
' MDY. ParseWhereClause and ParseOrderByClause cut clauses out of SQL text with regular
' expressions, and SetConnectionInfo rebuilds the settings that subclasses read when they open
' connections.
Imports Misario.Utility.Data.Providers
Imports System.Text.RegularExpressions

Namespace Data.Providers
	Public MustInherit Class DataProviderBase
		Protected _ConnectionString As New ConnectionString
		''' <summary>
		''' This starting value is overwritten by whatever type the constructor receives.
		''' </summary>
		Protected _ProviderType As enumDataProviderType = enumDataProviderType.SQLServer
		Public ReadOnly Property ConnectionString() As ConnectionString
			Get
				Return _ConnectionString
			End Get
		End Property
		Public ReadOnly Property Type() As enumDataProviderType
			Get
				Return _ProviderType
			End Get
		End Property

		Public MustOverride Function CreateDatabase(ByVal DatabaseName As String) As Boolean
		Public MustOverride Function CreateConnection() As Common.DbConnection
		Public MustOverride Function CreateDataAdapter(ByVal cmd As Common.DbCommand) As Common.DataAdapter
		Public MustOverride Function CreateCommandBuilder(ByVal da As Common.DataAdapter) As Common.DbCommandBuilder
		Public MustOverride Function CreateCommand(ByVal sSQL As String) As Common.DbCommand
		Public MustOverride Function CreateCommand(ByVal sSQL As String, ByVal CommandTimeout As Integer) As Common.DbCommand
		Public MustOverride Function CreateCommand(ByVal sSQL As String, ByVal cn As Common.DbConnection, ByVal CommandTimeout As Integer) As Common.DbCommand
		Public MustOverride Sub SetCrudCommands(ByVal da As Common.DataAdapter, ByVal InsertCommand As Common.DbCommand, ByVal SelectCommand As Common.DbCommand, ByVal UpdateCommand As Common.DbCommand, ByVal DeleteCommand As Common.DbCommand)

		Protected Overridable Function GetServerDateFormat() As String
			Return "MDY"
		End Function

		''' <summary>
		''' Doubling each single quote keeps the value inside one literal: O'Brien becomes
		''' 'O''Brien'. A Nothing input throws NullReferenceException from Replace.
		''' </summary>
		Public Overridable Function sqlText(ByVal sInput As String) As String
			Return "'" & sInput.Replace("'", "''") & "'"
		End Function
		''' <summary>
		''' Only the date part is written, with "-" separators, in the order named by the format
		''' code, which is compared case-insensitively; any unknown code, "" included, falls back to
		''' month-day-year. For example, DMY selects the pattern dd-MM-yyyy.
		''' </summary>
		Protected Overridable Function FormatDateString(ByVal dtInput As Date) As String
			Dim sFormat As String = GetServerDateFormat()
			Dim sReturn As String = ""

			Select Case sFormat.ToUpper
				Case "MDY"
					sReturn &= dtInput.Date.ToString("MM-dd-yyyy")
				Case "DMY"
					sReturn &= dtInput.Date.ToString("dd-MM-yyyy")
				Case "YMD"
					sReturn &= dtInput.Date.ToString("yyyy-MM-dd")
				Case "YDM"
					sReturn &= dtInput.Date.ToString("yyyy-dd-MM")
				Case "MYD"
					sReturn &= dtInput.Date.ToString("MM-yyyy-dd")
				Case "DYM"
					sReturn &= dtInput.Date.ToString("dd-yyyy-MM")
				Case Else
					sReturn &= dtInput.Date.ToString("MM-dd-yyyy")
			End Select

			Return sReturn
		End Function

		Public Overridable Function sqlDate(ByVal dtInput As Date) As String
			Dim sQuote As String = "'"
			Dim s As String = sQuote
			' Dates before 30 Dec 1899, DateTime.MinValue included, are moved to that day, which
			' is also NullHandler.NullDate(), so both empty-date values produce the same literal.
			If dtInput.Date < #12/30/1899# Then
				dtInput = New Date(1899, 12, 30, dtInput.Hour, dtInput.Minute, dtInput.Second)
			End If
			Return s & FormatDateString(dtInput) & sQuote
		End Function
		Public Overridable Function sqlDateTime(ByVal dtInput As Date) As String
			Dim s As String = ""
			Dim sQuote As String = "'"
			s = sQuote
			If dtInput.Date < #12/30/1899# Then
				dtInput = New Date(1899, 12, 30, dtInput.Hour, dtInput.Minute, dtInput.Second)
			End If
			s &= FormatDateString(dtInput)
			' At this point s already holds the opening quote and a non-empty date, so a space
			' always separates the date from the time.
			If s.Length > 1 Then
				s &= " "
			End If
			' The time is written in 24-hour form with the invariant culture, and fractions of a
			' second are dropped.
			s &= dtInput.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
			s &= sQuote
			Return s
		End Function
		Public Overridable Function sqlTime(ByVal dtInput As Date) As String
			Dim s As String = ""
			Dim sQuote As String = "'"
			s = sQuote
			Return s & dtInput.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & sQuote
		End Function
		''' <summary>
		''' Any text that the Guid constructor accepts, with or without braces, comes back as a
		''' quoted, upper-case, hyphenated literal. Empty or unparsable input gives the unquoted
		''' keyword NULL, and so does Nothing, whose Length call fails inside the Try.
		''' </summary>
		Public Overridable Function sqlGUID(ByVal sInput As String) As String
			Dim uid As New System.Guid
			Dim s As String = ""
			Dim bValid As Boolean = False
			Try
				If sInput.Length > 0 Then
					uid = New System.Guid(sInput)
					bValid = True
				End If
			Catch
			End Try
			If bValid Then
				s = "'" & uid.ToString() & "'"
			Else
				s = "NULL"
			End If
			Return s.ToUpper
		End Function
		''' <summary>
		''' Parses the same way as sqlGUID, but a valid GUID is returned without surrounding quotes.
		''' </summary>
		Public Overridable Function sqlInsertGUID(ByVal sInput As String) As String
			Dim uid As New System.Guid
			Dim s As String = ""
			Dim bValid As Boolean = False
			Try
				If sInput.Length > 0 Then
					uid = New System.Guid(sInput)
					bValid = True
				End If
			Catch
			End Try
			If bValid Then
				s = uid.ToString()
			Else
				s = "NULL"
			End If
			Return s.ToUpper
		End Function
		''' <summary>
		''' The default ToString uses no group separators, so in a culture with a decimal comma the
		''' only comma is the decimal mark, and 1,5 becomes 1.5.
		''' </summary>
		Public Overridable Function sqlFloat(ByVal sng As Single) As String
			Return sng.ToString().Replace(",", ".").Replace(" ", "")
		End Function
		Public Overridable Function sqlDec(ByVal dec As Decimal) As String
			Return dec.ToString().Replace(",", ".").Replace(" ", "")
		End Function

		''' <summary>
		''' Returns the text after the first WHERE, up to the first GROUP BY or HAVING, else the last
		''' ORDER BY if there is one, else to the end. The result is "" when there is no WHERE.
		''' Substring(6) removes "WHERE" and the character after it. One pass of double-space
		''' replacement only halves longer runs. Braces inside quoted GUID literals are removed.
		''' </summary>
		Public Function ParseWhereClause(ByVal sSQL As String) As String
			Dim rx As New Regex("(?<whereclause>\bWHERE\b(?:(?!\bGROUP BY\b|\bHAVING\b)[\W\w\s])+(?=GROUP BY|HAVING|ORDER BY))|(?<whereclause>\bWHERE\b[\W\w\s]+)", RegexOptions.IgnoreCase)
			Dim m As Match = rx.Match(sSQL)
			Dim s As String = ""
			If m.Success Then
				s = m.Value.Trim.Substring(6).Replace(vbTab, " ").Replace(vbCrLf, " ").Replace("  ", " ").Replace(" , ", ", ").Replace("'{", "'").Replace("}'", "'")
			End If
			Return s
		End Function
		''' <summary>
		''' Matches from the first ORDER BY to the end of the text; Substring(9) drops "ORDER BY"
		''' and the one character after it, so "ORDER BY name" gives "name".
		''' </summary>
		Public Function ParseOrderByClause(ByVal sSQL As String) As String
			Dim rx As New Regex("(?<orderPortion>\bORDER BY\b[\W\w\s]+)", RegexOptions.IgnoreCase)
			Dim m As Match = rx.Match(sSQL)
			Dim s As String = ""
			If m.Success Then
				s = m.Value.Trim.Substring(9).Replace(vbTab, " ").Replace(vbCrLf, " ").Replace("  ", " ").Replace(" , ", ", ").Replace("'{", "'").Replace("}'", "'")
			End If
			Return s
		End Function

		''' <summary>
		''' Replaces all settings with exactly these four keys; values containing ";" or "=" get
		''' quoted when the string is rendered for a connection.
		''' </summary>
		Public Sub SetConnectionInfo(ByVal sServerName As String, ByVal sDatabaseName As String, ByVal sUserName As String, ByVal sPassword As String)
			_ConnectionString.Clear()
			_ConnectionString.Add("server", sServerName)
			_ConnectionString.Add("database", sDatabaseName)
			_ConnectionString.Add("uid", sUserName)
			_ConnectionString.Add("password", sPassword)
		End Sub

		Public MustOverride Function ToParameters(ByVal params As QueryParameters) As Common.DbParameter()
		Public MustOverride Function ToParameter(ByVal param As QueryParameter) As Common.DbParameter


		''' <summary>
		''' Protected, so only subclasses construct it, each naming its own provider type.
		''' </summary>
		Protected Sub New(ByVal type As enumDataProviderType)
			Me._ProviderType = type
		End Sub
	End Class
End Namespace
