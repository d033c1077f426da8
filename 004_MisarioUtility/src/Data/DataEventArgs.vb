' Event data carrying an instance identifier and, optionally, the SQL text. Both values default to
' empty strings and cannot change after construction.
Namespace Data
    Public Class DataEventArgs
        Inherits EventArgs

        Private _SQL As String = ""
        Private _InstanceID As String = ""

        Public ReadOnly Property InstanceID() As String
            Get
                Return _InstanceID
            End Get
        End Property


        Public ReadOnly Property SQL() As String
            Get
                Return _SQL
            End Get
        End Property


        Public Sub New(ByVal sInstanceID As String)
            MyBase.New()
            _InstanceID = sInstanceID
        End Sub

        ''' <summary>
        ''' Chains to the one-argument constructor so the ID is set before the SQL.
        ''' </summary>
        Public Sub New(ByVal sInstanceID As String, ByVal sSQL As String)
            Me.New(sInstanceID)
            _SQL = sSQL
        End Sub
    End Class
End Namespace
