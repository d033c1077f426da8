' Control painted as a two-pixel etched separator: a grey line on the top row and a white line on
' the second row, across the control's width.
Imports Misario.Utility
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Namespace Controls
    <ComVisible(False)> _
    Public Class ctlEtchedLine
        Inherits Control

        Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)

            With pe.Graphics
                ' The grey pen is created and disposed of on each paint, while Pens.White is a
                ' shared pen and is not disposed of.
                Using pen As New Pen(Color.FromArgb(128, 128, 128))   'System grayish color
                    .DrawLine(pen, New Point(0, 0), New Point(Width, 0))
                End Using
                .DrawLine(Pens.White, New Point(0, 1), New Point(Width, 1))
            End With
            ' The base OnPaint runs after the lines are drawn, so Paint event handlers draw on top
            ' of them.
            MyBase.OnPaint(pe)

        End Sub

        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                ' The default of 75 by 2 matches the two rows drawn in OnPaint.
                Return New Size(75, 2)
            End Get
        End Property

        'needed for accidental Moved and Resize events while moving line - this way it's locked at Two pixels
        <Browsable(True), _
            Category("Layout"), _
            Description("Gets/Sets the width of the line")> _
        Public Overloads Property Width() As Integer
            Get
                Return Size.Width
            End Get
            Set(ByVal Value As Integer)
                ' Setting the width through this property always forces the height to 2; for
                ' example Width = 120 gives a 120 x 2 control.
                MyBase.Size = New Size(Value, 2)
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
