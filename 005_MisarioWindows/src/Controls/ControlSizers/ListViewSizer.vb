' Scales a list view like any control, then passes it to
' Forms.FormsHelpers.AutosizeListViewColumns after each resize; the constructor also records every
' column's width at construction time.
Imports Misario.Utility
Imports System.Drawing

Namespace Controls.ControlSizers
    Public Class ListViewSizer
        Inherits ControlSizer

        Private _OriginalColumnWidths As New List(Of Integer)
        Private _ListView As System.Windows.Forms.ListView

        Protected Overrides Sub OnResize(ByVal scale As System.Drawing.PointF)

            MyBase.OnResize(scale)

            ' Called after the base resize, so it sees the list view's new bounds and font.
            Forms.FormsHelpers.AutosizeListViewColumns(_ListView)

        End Sub

#Region "Constructors"

        Public Sub New(ByVal lv As System.Windows.Forms.ListView, ByVal bMaintainAspectRatio As Boolean)
            MyBase.New(lv, bMaintainAspectRatio)

            'store original column widths
            _ListView = lv
            For Each ch As ColumnHeader In lv.Columns
                _OriginalColumnWidths.Add(ch.Width)
            Next

        End Sub

#End Region

    End Class

End Namespace
