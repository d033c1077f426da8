' Fetch parameters that carry a SQL text, for use wherever a DataFetchParams is expected.
Namespace Data.Cache

    Public Class SqlDataFetchParams
        Inherits DataFetchParams


#Region " Class Attributes "

        Protected _SQL As String

#End Region


#Region " Properties "

        Public ReadOnly Property SQL() As String
            Get
                Return _SQL
            End Get
        End Property

#End Region


#Region " Shared Methods "

        ''' <summary>
        ''' This shadows the base Empty, so calling it through this type returns an
        ''' SqlDataFetchParams with SQL left as Nothing.
        ''' </summary>
        Public Shared Shadows Function Empty() As SqlDataFetchParams
            Return New SqlDataFetchParams
        End Function

#End Region


        '============================================================================================================
        'Constructors
        '============================================================================================================
        Public Sub New()
        End Sub

        Public Sub New(ByVal sSQL As String)
            ' The text is stored as given, without any checks.
            _SQL = sSQL
        End Sub

    End Class

End Namespace
