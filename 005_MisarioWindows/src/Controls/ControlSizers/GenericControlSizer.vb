' Sizer for controls with no special handling; it adds nothing to the base bounds, font and child
' scaling.
Imports Misario.Utility
Imports System.Drawing

Namespace Controls.ControlSizers
    Public Class GenericControlSizer
        Inherits ControlSizer

#Region "Constructors"

        Public Sub New(ByVal ctl As Control, ByVal bMaintainAspectRatio As Boolean)
            MyBase.New(ctl, bMaintainAspectRatio)
        End Sub

#End Region

    End Class
End Namespace
