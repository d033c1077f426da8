' Shared registry that attaches resize handling to top-level controls. Attach builds a
' TopLevelControlSizer, whose base constructor calls GetControlSizer for each child, so one sizer
' is created for every control in the tree, its type chosen by the control's class. Detach unhooks
' that sizer's form handlers and drops it. SizingExceptions must hold a control's flags before
' Attach runs, because each sizer reads them only once when it is built.
Imports Misario.Utility
Imports System.Windows.Forms

Namespace Controls.ControlSizers
    Public Class ResizeManager

        Private Shared _ParentControls As New Dictionary(Of Control, TopLevelControlSizer)
        ''' <summary>
        ''' Keyed by control instance and read by ControlSizer's constructor.
        ''' </summary>
        Private Shared _SizingExceptions As New Dictionary(Of Control, enumSizerException)

        ''' <summary> 
        ''' Returns a dictionary of controls exceptions for sizing 
        ''' </summary> 
        Public Shared ReadOnly Property SizingExceptions() As Dictionary(Of Control, enumSizerException)
            Get
                Return _SizingExceptions
            End Get
        End Property

        Public Shared ReadOnly Property ParentControls() As Dictionary(Of Control, TopLevelControlSizer)
            Get
                Return _ParentControls
            End Get
        End Property

#Region "Internal Helpers"

        Friend Shared Function GetControlSizer(ByVal ctl As Control, ByVal bMaintainAspectRatio As Boolean) As ControlSizer
            Dim Sizer As ControlSizer = Nothing

            'populate a new control sizer object and properly initialize
            If TypeOf ctl Is Button Then
                Sizer = New ButtonSizer(CType(ctl, Button), bMaintainAspectRatio)
            ElseIf TypeOf ctl Is System.Windows.Forms.ListView Then
                Sizer = New ListViewSizer(CType(ctl, System.Windows.Forms.ListView), bMaintainAspectRatio)
            ElseIf TypeOf ctl Is CheckBox Then
                Sizer = New CheckBoxSizer(CType(ctl, CheckBox), bMaintainAspectRatio)
            Else
                Sizer = New GenericControlSizer(ctl, bMaintainAspectRatio)
            End If

            Return Sizer
        End Function

#End Region

#Region "API"

#Region "Attach"

        Public Shared Sub Attach(ByVal ctl As Control)
            Attach(ctl, False)
        End Sub

        Public Shared Sub Attach(ByVal ctl As Control, ByVal bMaintainAspectRatio As Boolean)
            'add new parent control sizer for the provided
            Dim TopSizer As New TopLevelControlSizer(ctl, bMaintainAspectRatio)
            ' Dictionary.Add throws if the control is already attached, so a control must be
            ' detached before it is attached again.
            _ParentControls.Add(ctl, TopSizer)
        End Sub

#End Region

#Region "Detach"

        Public Shared Sub Detach(ByVal ctl As Control)
            ' Detaching a control that was never attached does nothing.
            If _ParentControls.ContainsKey(ctl) Then
                Dim oTopSizer As TopLevelControlSizer = _ParentControls(ctl)
                oTopSizer.UnbindForm()

                'finally, remove the top level sizer - since it's going to die here
                _ParentControls.Remove(ctl)

            End If
        End Sub

#End Region

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

    End Class

End Namespace
