Namespace Controls
    ''' <summary>
    ''' A ListView that carries an instance identifier, so a form can tell apart several lists it
    ''' fills from different sources.
    ''' </summary>
    Public Class ListView
        Inherits System.Windows.Forms.ListView

        Private _InstanceID As String = ""

        <System.ComponentModel.Category("Data")> _
        Public Property InstanceID() As String
            Get
                Return _InstanceID
            End Get
            Set(ByVal value As String)
                _InstanceID = value
            End Set
        End Property

    End Class
End Namespace
