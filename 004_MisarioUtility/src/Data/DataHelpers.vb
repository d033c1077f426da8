' Shared helpers for building a database connection string, normalising GUID text, stripping the
' date or time part from Date values, and writing or reading ISO-style timestamps that carry an
' offset. The connection builder fills blank server, database and credential arguments from
' DbConnectionSettings and DPDat. The timestamp writers emit the UTCDateFormat shape, which
' FromUTCTimeString and IsUTCTimeString parse back. Most of the date and GUID routines send
' failures to HandleError and resume according to its MsgBoxResult.
Imports Misario.Utility.Crypto
Imports Misario.Utility.Exceptions
Imports System.Text.RegularExpressions

Namespace Data
    Public Class DataHelpers

        ''' <summary>
        ''' The "+00:00" suffix is literal text, so the output always claims UTC whether or not the
        ''' value was converted.
        ''' </summary>
        Public Const UTCDateFormat As String = "yyyy-MM-ddTHH:mm:ss+00:00"

        ''' <summary>
        ''' Both TruePart and FalsePart are evaluated by the caller before the call, unlike the If
        ''' operator, so neither may depend on Expression being true.
        ''' </summary>
        Public Shared Function Iif2(Of T)(ByVal Expression As Boolean, ByVal TruePart As T, ByVal FalsePart As T) As T
            If Expression Then
                Return TruePart
            Else
                Return FalsePart
            End If
        End Function

        ''' <summary>
        ''' sServer and sDatabase are ByVal, so defaults chosen here stay local; sUser and sPassword
        ''' are ByRef, so stored credentials loaded here are written back to the caller.
        ''' </summary>
        Public Shared Function GetMisarioPlatformConnectString(ByVal sServer As String, _
                                                        ByVal sDatabase As String, _
                                                        ByRef sUser As String, _
                                                        ByRef sPassword As String) As String

            ' On failure, control jumps to ErrHandler and the function returns Nothing.
            On Error GoTo ErrHandler

            Dim m_ini As New DbConnectionSettings
            Dim sBuf As String
            Dim sAddlConn As String

            ' Unqualified Len here resolves to this class's own Len, so a Nothing argument counts
            ' as empty and falls through to the settings value, then the literal default.
            If Len(sServer) = 0 Then
                sServer = m_ini.DolDBServer
                If Len(sServer) = 0 Then
                    sServer = "(local)"
                End If
            End If

            If Len(sDatabase) = 0 Then
                sDatabase = m_ini.DolInitialCatalog
                If Len(sDatabase) = 0 Then
                    sDatabase = "MisarioPlatform"
                End If
            End If

            ' Stored credentials are loaded only when the user is blank; a supplied user with a
            ' blank password is used as given.
            If Len(sUser) = 0 Then
                Dim m_dpd As New DPDat
                m_dpd.Decrypt()
                sUser = m_dpd.User
                sPassword = m_dpd.Password
            End If

            ' Example: server "(local)", database "Db1", user "u", password "p" gives "user
            ' id=u;password=p;database=Db1;server=(local)".
            sBuf = "user id=" & sUser & ";password=" & sPassword & ";database=" & sDatabase & ";server=" & sServer
            sAddlConn = m_ini.AddlConnString
            If Len(sAddlConn) > 0 Then
                sBuf = sBuf & ";" & sAddlConn
            End If

            ' When an override template is set, it replaces the built string entirely, so
            ' AddlConnString is not applied; only the four placeholders are substituted.
            If Not String.IsNullOrEmpty(m_ini.OverrideConnectionString) Then
                Dim sRetVal As String
                sRetVal = m_ini.OverrideConnectionString.Replace("{server}", sServer)
                sRetVal = sRetVal.Replace("{database}", sDatabase)
                sRetVal = sRetVal.Replace("{userid}", sUser)
                sRetVal = sRetVal.Replace("{password}", sPassword)
                Return sRetVal
            End If

            Return sBuf

ErrHandler:

            ' Only a missing file produces a message; every other error falls out silently, still
            ' returning Nothing.
            Dim ex As Exception = Err.GetException
            If TypeOf ex Is System.IO.FileNotFoundException Then
                MsgBox("I could not find or access the file """ & CType(ex, System.IO.FileNotFoundException).FileName & """, which is necessary to run this application.  Please ensure this file exists, that your network permissions allow access to it and try again.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            End If

        End Function

        'Returns a string containing a GUID, which is guaranteed to be pretty unique
        Public Shared Function GenGUID() As String
            ' The result has no braces, so it differs in form from InsertGUID output; compare the
            ' two through GuidsEqual.
            Return Guid.NewGuid.ToString.ToUpper
        End Function

        'Returns the current date/time with system precision
        Public Shared Function DateNow() As Date
            Return DateTime.Now
        End Function

        'Extract the time portion of a value and load it into a datetime with the date component equal to
        'December 30, 1899.
        'This is due to a badly thought out decision to carry both a date and a time value throughout the Misario Platform
        'DB tables.  Because of this, there are times when a VB process can compare two dates which are in actuality the same
        'by the time portion of the second is different than the first
        Public Shared Function ParamTimeValue(ByVal dt As Date) As Date
            On Error GoTo ErrHandler

            ' Milliseconds are dropped along with the date, so two values differing only in
            ' milliseconds map to the same result.
            Dim d2ret As Date = New Date(1899, 12, 30, dt.Hour, dt.Minute, dt.Second)
            Return d2ret

ErrHandler:
            ' Retry re-runs the failing statement and Ignore resumes after it; any other result
            ' leaves the function returning the default Date.
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry : Resume
                Case MsgBoxResult.Ignore : Resume Next
            End Select
        End Function

        'Extract the time portion of a date and load it into a datetime with the date component equal to 1/1/0001
        Public Shared Function TimeValue(ByVal dt As Date) As Date
            On Error GoTo ErrHandler

            ' Year 1 is the minimum Date, so the result compares purely by time of day.
            Dim d2ret As Date = New Date(1, 1, 1, dt.Hour, dt.Minute, dt.Second)
            Return d2ret

ErrHandler:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry : Resume
                Case MsgBoxResult.Ignore : Resume Next
            End Select
        End Function

        'Converts a supplied string into a time value
        Public Shared Function TimeValue(ByVal dt As String) As Date
            On Error GoTo ErrHandler

            ' Date.Parse uses the current culture, so the same text can parse differently on other
            ' machines.
            Return TimeValue(Date.Parse(dt))

ErrHandler:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry : Resume
                Case MsgBoxResult.Ignore : Resume Next
            End Select
        End Function

        'Extract the date component from a supplied date
        Public Shared Function DateValue(ByVal dt As Date) As Date
            On Error GoTo ErrHandler

            ' The time part becomes midnight while the year, month and day are kept.
            Return New Date(dt.Year, dt.Month, dt.Day)

ErrHandler:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry : Resume
                Case MsgBoxResult.Ignore : Resume Next
            End Select
        End Function

        Public Shared Function DateValue(ByVal dt As String) As Date
            On Error GoTo ErrHandler

            ' Culture-dependent like the string TimeValue; a date-only string parses with
            ' midnight, which is then kept.
            Return DateValue(Date.Parse(dt))

ErrHandler:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry : Resume
                Case MsgBoxResult.Ignore : Resume Next
            End Select
        End Function

        Public Shared Function GuidsEqual(ByVal sGuid1 As String, ByVal sGuid2 As String) As Boolean
            ' Both sides are trimmed, braced and uppercased first, so "abc}" equals "{ABC}", and
            ' two blank values compare equal.
            Return InsertGUID(sGuid1) = InsertGUID(sGuid2)
        End Function

        Public Shared Function InsertGUID(ByVal sGUID As String) As String
            ' Passing False guarantees a String, never DBNull, so the CStr conversion is always
            ' valid.
            Return CStr(InsertGUID(sGUID, False))
        End Function

        Public Shared Function InsertGUID(ByVal sGUID As String, ByVal bReturnNull As Boolean) As Object
            On Error GoTo ErrHandler

            ' Trim of Nothing gives an empty string, so Nothing takes the empty branch.
            sGUID = Trim(sGUID)
            If Len(sGUID) > 0 Then
                ' Each brace is added only if missing, and the content is not checked as a GUID: "
                ' abc " becomes "{ABC}".
                If Left(sGUID, 1) <> "{" Then
                    sGUID = "{" & sGUID
                End If
                If Right(sGUID, 1) <> "}" Then
                    sGUID = sGUID & "}"
                End If
                Return sGUID.ToUpper
            Else
                ' DBNull lets a caller store a database NULL directly instead of an empty string.
                If bReturnNull Then
                    Return DBNull.Value
                Else
                    Return ""
                End If
            End If

ErrHandler:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry : Resume
                Case MsgBoxResult.Ignore : Resume Next
            End Select
        End Function

        Public Shared Function ToUTCTimeString(dtLocal As Date) As String
            ' ToUniversalTime treats an Unspecified value as local time; a value already of kind
            ' Utc is not shifted.
            Return dtLocal.ToUniversalTime.ToString(UTCDateFormat, System.Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Shared Function ToUTCTimeStringUnspecified(dtLocal As Date) As String
            ' No conversion happens, so the caller must already hold a UTC value for the suffix to
            ' be accurate.
            Return dtLocal.ToString(UTCDateFormat, System.Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Shared Function FromUTCTimeString(sUTC As String) As Date
            ' The pattern is unanchored, so it takes the first timestamp found anywhere in the
            ' text, accepts "." or ":" as separators, and treats fraction and offset as optional.
            Dim pattern As String = "(?<Year>[0-9]{4})" & _
                                    "\-(?<Month>[0-9]{2})" & _
                                    "\-(?<Day>[0-9]{2})" & _
                                    "T(?<Hour>[0-9]{2})" & _
                                    "(\.|\:)(?<Minute>[0-9]{2})" & _
                                    "(\.|\:)(?<Second>[0-9]{2})" & _
                                    "(?<SecondFraction>\.[0-9]{1,10}){0,1}" & _
                                    "((?<OffsetSign>\+|-)(?<OffsetHour>[0-9]{2})" & _
                                    "(\.|\:)(?<OffsetMinute>[0-9]{2})){0,1}"
            Dim rgx As New Regex(pattern, RegexOptions.IgnoreCase + RegexOptions.Singleline)
            Dim mtch As System.Text.RegularExpressions.Match = rgx.Match(sUTC)
            If (mtch IsNot Nothing) AndAlso (mtch.Value.Length > 0) Then
                Try
                    ' The string-to-Integer conversions are implicit; the regex guarantees digits,
                    ' so only range checks can fail later.
                    Dim iYear As Integer = mtch.Groups("Year").Value
                    Dim iMonth As Integer = mtch.Groups("Month").Value
                    Dim iDay As Integer = mtch.Groups("Day").Value
                    Dim iHour As Integer = mtch.Groups("Hour").Value
                    Dim iMinute As Integer = mtch.Groups("Minute").Value
                    Dim iSecond As Integer = Val(mtch.Groups("Second").Value)
                    ' Val(".7") is 0.7, which rounds to 1 second; Math.Round rounds halves to
                    ' even, so ".5" adds nothing.
                    iSecond += CInt(System.Math.Round(Val(mtch.Groups("SecondFraction").Value)))
                    Dim sSign As String = mtch.Groups("OffsetSign").Value
                    Dim OffsetHour As Integer = Val(mtch.Groups("OffsetHour").Value)
                    Dim OffsetMinute As Integer = Val(mtch.Groups("OffsetMinute").Value)
                    ' Any failure from here on, such as an out-of-range field, is passed on to the
                    ' caller. No match returns the default Date 0001-01-01.
                    Dim dt As DateTime = New DateTime(iYear, iMonth, iDay, iHour, iMinute, iSecond)
                    ' The offset is reversed to reach UTC: "T10:30:00-05:00" gives 15:30 and
                    ' "T10:30:00+02:00" gives 08:30; with no offset the time is taken as-is. The
                    ' result's Kind is Unspecified.
                    If sSign = "-" Then
                        dt = dt.AddHours(OffsetHour)
                        dt = dt.AddMinutes(OffsetMinute)
                    ElseIf sSign = "+" Then
                        dt = dt.AddHours(0 - OffsetHour)
                        dt = dt.AddMinutes(0 - OffsetMinute)
                    End If
                    Return dt
                Catch
                    Throw
                End Try
            End If
        End Function

        Public Shared Function IsUTCTimeString(sUTC As String) As Boolean
            ' This stricter pattern demands ":" separators, no fraction and a "+" offset, which is
            ' the exact UTCDateFormat shape; it is still unanchored.
            Dim pattern As String = "(?<Year>[0-9]{4})" & _
                                    "\-(?<Month>[0-9]{2})" & _
                                    "\-(?<Day>[0-9]{2})" & _
                                    "T(?<Hour>[0-9]{2})" & _
                                    "\:(?<Minute>[0-9]{2})" & _
                                    "\:(?<Second>[0-9]{2})" & _
                                    "\+(?<OffsetHour>[0-9]{2})" & _
                                    "\:(?<OffsetMinute>[0-9]{2})"
            Dim rgx As New Regex(pattern, RegexOptions.IgnoreCase + RegexOptions.Singleline)
            Dim mtch As System.Text.RegularExpressions.Match = rgx.Match(sUTC)
            If (mtch IsNot Nothing) AndAlso (mtch.Value.Length > 0) Then
                Try
                    ' The trial parse rejects matches with out-of-range fields, such as month 13,
                    ' by throwing into the empty Catch.
                    FromUTCTimeString(sUTC)
                    Return True
                Catch
                End Try
            End If
            Return False
        End Function

        Public Shared Function IsGUID(sGUID As String) As Boolean
            Try
                ' Guid's constructor accepts several layouts, with or without braces or hyphens;
                ' Nothing or malformed text throws and yields False.
                Dim g As New Guid(sGUID)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Inside this class, this member takes precedence over Microsoft.VisualBasic's Len for
        ''' string arguments; Nothing counts as length 0.
        ''' </summary>
        Public Shared Function Len(ByVal s As String) As Integer
            If s Is Nothing Then
                Return 0
            Else
                Return s.Length
            End If
        End Function

    End Class
End Namespace
