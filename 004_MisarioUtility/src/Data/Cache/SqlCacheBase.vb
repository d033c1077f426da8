Imports System.Text.RegularExpressions


Namespace Data.Cache

    Public MustInherit Class SqlCacheBase(Of T As {Structure}, _
                                              C As {SqlCacheItem(Of T), New}, _
                                              P As {SqlDataFetchParams})
        Inherits CacheBase(Of T, Recordset, C, P)


#Region " SQL Parsing "

        Protected Function ParseWhereClause(ByVal sSQL As String) As String
            ' The greedy run in the first branch stops before the first GROUP BY or HAVING, else
            ' before the last ORDER BY, and the second branch takes WHERE to the end when none follows.
            Dim _rx As New Regex("(?<whereclause>\bWHERE\b(?:(?!\bGROUP BY\b|\bHAVING\b)[\W\w\s])+(?=GROUP BY|HAVING|ORDER BY))|(?<whereclause>\bWHERE\b[\W\w\s]+)", RegexOptions.IgnoreCase)
            Dim _match As Match = _rx.Match(sSQL)
            Dim _result As String = ""

            If _match.Success Then
                ' Substring(6) drops "WHERE" and its space, so "SELECT * FROM t WHERE a = 1 ORDER
                ' BY b" gives "a = 1".
                _result = _match.Value.Trim().Substring(6).Replace(Chr(9), " ").Replace(vbNewLine, " ").Replace("  ", " ").Replace(" , ", ", ").Replace("'{", "'").Replace("}'", "'")
            End If

            Return _result
        End Function

        Protected Function ParseOrderByClause(ByVal sSQL As String) As String
            Dim _rx As New Regex("(?<orderPortion>\bORDER BY\b[\W\w\s]+)", RegexOptions.IgnoreCase)
            Dim _match As Match = _rx.Match(sSQL)
            Dim _result As String = ""

            If _match.Success Then
                ' Substring(9) drops "ORDER BY " and its space, so the same query gives "b".
                _result = _match.Value.Trim().Substring(9).Replace(Chr(9), " ").Replace(vbNewLine, " ").Replace("  ", " ").Replace(" , ", ", ").Replace("'{", "'").Replace("}'", "'")
            End If

            Return _result
        End Function

#End Region

    End Class

End Namespace
