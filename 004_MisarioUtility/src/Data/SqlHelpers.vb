Imports System.Globalization
Imports Misario.Utility.Exceptions

Namespace Data

''' <summary>
''' Turns values into SQL literal text.
''' </summary>
Public Class SqlHelpers

    ''' <summary>
    ''' Nothing, DBNull or an empty string gives the unquoted word Null.
    ''' </summary>
    Public Shared Function sqlGUID(ByVal vGUID As String) As String
        On Error GoTo ErrorHandler
        Dim idx As Integer

        If Not IsNothing(vGUID) AndAlso Not IsDBNull(vGUID) AndAlso Len(vGUID) > 0 Then
            ' make sure the user hasn't tried to put quotes or the GUID() function in themselves
            idx = InStr(vGUID, "guid")
            If idx > 0 Then
                ' Drops "guid" plus the character after it, then trims one character from each
                ' end.
                vGUID = Left$(vGUID, idx - 1) & Mid(vGUID, idx + 5)
                vGUID = Mid$(vGUID, 2)
                vGUID = Left$(vGUID, Len(vGUID) - 1)
            End If

            ' add brackets if they don't have them
            If Left$(vGUID, 1) <> "{" Then vGUID = "{" & vGUID
            If Right$(vGUID, 1) <> "}" Then vGUID = vGUID & "}"

            ' put single quotes around it
            sqlGUID = "'" & Replace(vGUID, "'", "''") & "'"
        Else
            sqlGUID = "Null"
        End If

        Exit Function

ErrorHandler:
        Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Access needs # delimiters; other targets get single quotes. Dates on or before 1899-12-30
    ''' are written as that literal date. The date part is written as yyyy-MM-dd,
    ''' and the time is always appended as HH:mm:ss.
    ''' </summary>
    Public Shared Function sqlDate(ByVal dSQLDate As Date, Optional ByVal bTimeOnly As Boolean = False, Optional ByVal bForceAccess As Boolean = False) As String

        On Error GoTo ErrorHandler

        Dim sTmp As String, sDateDeterminant As String

        If bForceAccess Then
            sDateDeterminant = "#"
        Else
            sDateDeterminant = "'"
        End If
        sTmp = sDateDeterminant

        If Not bTimeOnly Then
            ' Convert to sqlDate
            If DateValue(CStr(dSQLDate)) > #12/30/1899# Then
                sTmp = sTmp & DateValue(CStr(dSQLDate)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Else
                sTmp = sTmp & "1899-12-30"
            End If
        End If

        ' Length above 1 means a date was written, so a space separates it from the time. In
        ' time-only mode, sTmp still holds just the delimiter.
        If Len(sTmp) > 1 Then sTmp = sTmp & " "
        sTmp = sTmp & CDate(dSQLDate).ToString("HH:mm:ss", CultureInfo.InvariantCulture)

        sqlDate = sTmp & sDateDeterminant

        Exit Function

ErrorHandler:
        Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Doubles every single quote, then wraps the result in quotes: it's becomes 'it''s'. Nothing
    ''' gives ''.
    ''' </summary>
    Public Shared Function sqlText(ByVal sInput As String) As String

        On Error GoTo ErrorHandler

        Dim idx As Integer = 0

        ' make sure that the user isn't a wise ass and append single quotes to the beginning and end of the sInput
        Do
            idx = InStr(idx + 1, sInput, "'")
            If idx > 0 Then
                sInput = Left$(sInput, idx - 1) & "'" & Mid$(sInput, idx)
                ' Steps past the doubled pair so the next search does not find the inserted quote
                ' again.
                idx = idx + 1
            End If
        Loop While idx > 0

        sqlText = "'" & sInput & "'"

        Exit Function
ErrorHandler:
        Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

End Class

End Namespace
