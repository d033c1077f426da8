' Holds a colour as alpha plus hue, saturation and brightness, the last three Doubles in 0..1, and
' converts to and from System.Drawing.Color. FromRGB derives them from the largest and smallest
' RGB channels, and ToRGB rebuilds the channels by picking one of six hue sectors. The property
' setters clamp into 0..1, but the constructors write the backing fields directly.
Imports System.Drawing
Imports Misario.Utility.Exceptions

Namespace Controls.Colors
Public Class HsbColor

#Region "Public Properties"

    ''' <summary>
    ''' 255 means fully opaque; FromRGB and the four-argument constructor overwrite it.
    ''' </summary>
    Public Property A() As Byte = 255

    Public Property H() As Double
        Get
            Return _H
        End Get
        Set(ByVal Value As Double)
            ' Out-of-range input is clamped, not rejected: -0.2 stores 0 and 1.5 stores 1. S and B
            ' behave the same.
            _H = Value
            If _H < 0 Then
                _H = 0
            ElseIf _H > 1 Then
                _H = 1
            End If
        End Set
    End Property
    Private _H As Double = 0

    Public Property S() As Double
        Get
            Return _S
        End Get
        Set(ByVal Value As Double)
            _S = Value
            If _S < 0 Then
                _S = 0
            ElseIf _S > 1 Then
                _S = 1
            End If
        End Set
    End Property
    Private _S As Double = 0

    Public Property B() As Double
        Get
            Return _B
        End Get
        Set(ByVal Value As Double)
            _B = Value
            If _B < 0 Then
                _B = 0
            ElseIf _B > 1 Then
                _B = 1
            End If
        End Set
    End Property
    Private _B As Double = 0

#End Region

#Region "Public Shared Methods"

    ''' <summary>
    ''' Pure blue (0,0,255): hi is 255 from B, lo is 0 and d is 255, so B=1, S=1 and
    ''' H=(240+0)/360=2/3.
    ''' </summary>
    Public Shared Function FromRGB(ByVal c As Color) As HsbColor
        On Error GoTo PROC_ERR

        Dim hsb As New HsbColor
        Dim hi As Integer = 0
        Dim lo As Integer = 0
        Dim d As Integer = 0
        Dim dH As Double = 0
        Dim sum As Integer

        hsb.A = c.A

        If c.R > c.G Then
            hi = c.R
            lo = c.G
        Else
            hi = c.G
            lo = c.R
        End If

        If c.B > hi Then
            hi = c.B
        End If
        If c.B < lo Then
            lo = c.B
        End If

        d = hi - lo
        sum = hi + lo

        hsb.B = CDbl(hi) / 255
        ' Black would divide by zero, so its saturation is set to 0.
        If hi = 0 Then
            hsb.S = 0
        Else
            hsb.S = d / CDbl(hi)
        End If

        If d = 0 Then
            dH = 0
        Else
            dH = 60 / d
        End If

        If hi = c.R Then
            ' With red highest and blue above green, the degree value is negative, so 360 wraps it
            ' into range. CInt makes the subtraction Integer arithmetic, so negative differences
            ' are kept.
            If c.G < c.B Then
                hsb.H = ((360 + (dH * (CInt(c.G) - c.B))) / 360)
            Else
                hsb.H = ((dH * (CInt(c.G) - c.B)) / 360)
            End If
        ElseIf hi = c.G Then
            hsb.H = ((120 + (dH * (CInt(c.B) - c.R))) / 360)
        ElseIf hi = c.B Then
            hsb.H = ((240 + (dH * (CInt(c.R) - c.G))) / 360)
        End If

        FromRGB = hsb

PROC_EXIT:
        Exit Function
PROC_ERR:
        ' Retry re-runs the failing statement and Ignore continues after it; any other answer
        ' exits with the default return value.
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select

    End Function

#End Region

#Region "Public Methods"

    Public Function ToRGB() As Color
        On Error GoTo PROC_ERR

        Dim hi As Integer = 0
        Dim lo As Integer = 0
        Dim d As Integer = 0
        Dim dH As Double = 0

        hi = Me.B * 255
        lo = (1 - Me.S) * (Me.B / 1) * 255
        d = hi - lo
        dH = CDbl(d) / 255

        ' Sectors of 1/6 are tested in order, so a boundary like 1/6 goes to the earlier one; 1530
        ' is 6*255. For H=1/12, S=1, B=1: hi is 255, lo is 0, dH is 1, and d=127.5 rounds to 128,
        ' giving (255,128,0).
        If (Me.H >= 0 And Me.H <= 1 / 6) Then
            d = ((Me.H - 0) * dH * 1530) + lo

            Return Color.FromArgb(Me.A, hi, d, lo)
        ElseIf (Me.H <= 1 / 3) Then
            d = -((Me.H - 1 / 6) * dH) * 1530 + hi

            Return Color.FromArgb(Me.A, d, hi, lo)
        ElseIf (Me.H <= 1 / 2) Then
            d = ((Me.H - 1 / 3) * dH * 1530) + lo

            Return Color.FromArgb(Me.A, lo, hi, d)
        ElseIf (Me.H <= 2 / 3) Then
            d = -((Me.H - 1 / 2) * dH) * 1530 + hi

            Return Color.FromArgb(Me.A, lo, d, hi)
        ElseIf (Me.H <= 5 / 6) Then
            d = ((Me.H - 2 / 3) * dH * 1530) + lo

            Return Color.FromArgb(Me.A, d, lo, hi)
        ElseIf (Me.H <= 1) Then
            d = -((Me.H - 5 / 6) * dH) * 1530 + hi

            Return Color.FromArgb(Me.A, hi, lo, d)
        Else
            Return Color.FromArgb(Me.A, 0, 0, 0)
        End If

PROC_EXIT:
        Exit Function
PROC_ERR:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select

    End Function

#End Region

#Region "Constructors"

    Public Sub New()

        MyBase.New()

    End Sub

    Public Sub New(ByVal h As Double, ByVal s As Double, ByVal b As Double)

        MyBase.New()

        _H = h
        _S = s
        _B = b

    End Sub

    Public Sub New(ByVal a As Byte, ByVal h As Double, ByVal s As Double, ByVal b As Double)

        MyBase.New()

        _A = a
        _H = h
        _S = s
        _B = b

    End Sub

#End Region

End Class
End Namespace
