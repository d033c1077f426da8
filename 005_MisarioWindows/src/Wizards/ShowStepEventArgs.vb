' Event data that carries the direction by which a wizard step was reached. The direction is fixed
' by the constructor and exposed read-only through Direction.
Imports System.Runtime.InteropServices

Namespace Wizards
    <ComVisible(False)> Public Class ShowStepEventArgs
        Inherits System.EventArgs

        Public Sub New(ByVal direction As enumStepDirection)
            _Direction = direction
        End Sub

        Private _Direction As enumStepDirection
        Public ReadOnly Property Direction() As enumStepDirection
            Get
                Return _Direction
            End Get
        End Property

    End Class
End Namespace
