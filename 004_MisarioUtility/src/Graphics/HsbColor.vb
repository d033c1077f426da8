' Converts between System.Drawing.Color and a hue/saturation/brightness form whose three
' components are fractions from 0 to 1, plus an alpha byte. The shared FromRGB builds an instance
' from a color, and ToRGB turns an instance back into a color. For the color 200,50,100 the two
' steps round-trip exactly. The H, S and B setters clamp to 0..1, but the constructors write the
' fields directly and store values as given. Both conversions pass runtime errors to HandleError.
Imports Misario.Utility.Exceptions

Namespace Graphics
Public Class HsbColor
#Region "Public Properties"
    ''' <summary>
    ''' The defaults describe opaque black: all three components are 0 and alpha is 255.
    ''' </summary>
    Private _H As Double = 0.0#
    Private _S As Double = 0.0#
    Private _B As Double = 0.0#
    Private _A As Byte = 255


    Public Property A() As Byte
        Get
            Return _A
        End Get
        Set(ByVal value As Byte)
            _A = value
        End Set
    End Property

    Public Property H() As Double
        Get
            Return _H
        End Get
        Set(ByVal value As Double)
            ' Out-of-range values are clamped rather than rejected; NaN fails both tests and is
            ' stored unchanged.
            _H = value
            If _H < 0.0# Then
                _H = 0.0#
            ElseIf _H > _
                1.0# Then
                _H = 1.0#
            End If
        End Set
    End Property

    Public Property S() As Double
        Get
            Return _S
        End Get
        Set(ByVal value As Double)
            _S = value
            If _S < 0.0# Then
                _S = 0.0#
            ElseIf _S > 1.0# Then
                _S = 1.0#
            End If
        End Set
    End Property

    Public Property B() As Double
        Get
            Return _B
        End Get
        Set(ByVal value As Double)
            _B = value
            If _B < 0.0# Then
                _B = 0.0#
            ElseIf _B > 1.0# Then
                _B = 1.0#
            End If
        End Set
    End Property

#End Region 'Public Properties
#Region "Shared Methods"
    'Color To HSB
    Public Shared Function FromRGB(ByVal c As System.Drawing.Color) As HsbColor
        On Error GoTo ErrorHandler
        ' Adapted to always return a value from 0 to 1
        ' BUT RGB is 0 to 255
        Dim result As HsbColor = New HsbColor
        Dim max As Integer = 0
        Dim min As Integer = 0
        Dim delMax As Integer = 0
        Dim deg As Double = 0.0#

        result.A = c.A

        ' Identify Maximum And Minimum RGB Value
        If CInt(c.R) > CInt(c.G) Then
            max = c.R
            min = c.G
        Else
            max = c.G
            min = c.R
        End If

        If c.B > max Then
            max = c.B
        End If
        If c.B < min Then
            min = c.B
        End If

        ' Calculate Color Difference
        delMax = max - min
        Dim S2 As Integer = max + min

        ' Calculate Brightness Value
        result.B = max / 255.0#

        ' Calculate Saturation Value
        If max = 0 Then
            ' A black color gets saturation 0, which also avoids dividing by a zero maximum.
            result.S = 0
        Else
            ' Saturation is the spread over the maximum, for example 150/200 = 0.75 for
            ' 200,50,100.
            result.S = delMax / max
        End If

        ' Calculate Hue Value
        If delMax = 0 Then
            deg = 0.0#
        Else
            ' deg converts one unit of channel difference into degrees within a 60-degree sector;
            ' for 200,50,100 it is 60/150 = 0.4. A gray has delMax 0, so deg stays 0 and its hue
            ' becomes 0.
            deg = 60 / delMax
        End If

        ' Ties resolve to the first matching test, so a gray, or a red tied with another channel,
        ' takes the red branch.
        If max = c.R Then
            ' CInt widens the bytes so G - B can be negative. For 200,50,100, red is the maximum
            ' and G < B, so 360 is added to keep the hue positive: (360 + 0.4 * -50) / 360 =
            ' 340/360.
            If CInt(c.G) < CInt(c.B) Then
                result.H = (360.0# + (deg * (CInt(c.G) - CInt(c.B)))) / 360.0#
            Else
                result.H = (deg * (CInt(c.G) - CInt(c.B))) / 360.0#
            End If
        ElseIf max = c.G Then
            result.H = (120.0# + (deg * (CInt(c.B) - CInt(c.R)))) / 360.0#
        ElseIf max = c.B Then
            result.H = (240.0# + (deg * (CInt(c.R) - CInt(c.G)))) / 360.0#
        End If

        ' Return The HSB Color
        Return result
ErrorHandler:
        ' Retry re-runs the failing statement and Ignore continues with the next one. Any other
        ' answer leaves the function returning Nothing.
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Function

    'HSB to RGB
    Public Function ToRGB() As System.Drawing.Color
        On Error GoTo ErrorHandler
        Dim maxChannel As Integer = 0
        Dim minChannel As Integer = 0
        Dim Component As Integer = 0
        Dim difference As Double = 0.0#

        ' Calculate Brightness
        maxChannel = CInt(Me.B * 255)
        ' This is the lowest channel value, (1 - S) * B * 255. For B = 200/255 and S = 0.75 it
        ' gives 50, with maxChannel 200.
        minChannel = CInt((1 - Me.S) * (Me.B / 1) * 255)

        ' Scale Hue 
        difference = (maxChannel - minChannel) / 255.0#

        ' Determine Section Of Hue And Calculate RGB Values
        If Me.H >= 0 And Me.H <= (1.0# / 6.0#) Then
            ' From 0 < H < 60
            Component = CInt(((Me.H - 0) * difference * 1530) + minChannel)
            ' 1530 is 6 * 255, so moving H across one sixth moves Component through the whole span
            ' maxChannel - minChannel. Rising sectors add to minChannel, and falling sectors
            ' subtract from maxChannel.
            Return Color.FromArgb(Me.A, maxChannel, Component, minChannel)

        ElseIf Me.H <= (2.0# / 6.0#) Then
            ' From 60 < H < 120
            Component = CInt(((-(Me.H - (1.0# / 6.0#))) * difference * 1530) + _
                maxChannel)
            Return Color.FromArgb(Me.A, Component, maxChannel, minChannel)

        ElseIf Me.H <= (3.0# / 6.0#) Then
            ' From 120 < H < 180
            Component = CInt(((Me.H - (2.0# / 6.0#)) * difference * 1530) + minChannel)
            Return Color.FromArgb(Me.A, minChannel, maxChannel, Component)

        ElseIf Me.H <= (4.0# / 6.0#) Then
            ' From 180 < H < 240
            Component = CInt(((-(Me.H - (3.0# / 6.0#))) * difference * 1530) + _
                maxChannel)
            Return Color.FromArgb(Me.A, minChannel, Component, maxChannel)

        ElseIf Me.H <= (5.0# / 6.0#) Then
            ' From 240 < H < 300
            Component = CInt(((Me.H - (4.0# / 6.0#)) * difference * 1530) + _
                minChannel)
            Return Color.FromArgb(Me.A, Component, minChannel, maxChannel)

        ElseIf Me.H <= 1.0# Then
            ' From 300 < H < 360
            Component = CInt(((-(Me.H - (5.0# / 6.0#))) * difference * 1530) + maxChannel)
            ' Continuing the example, -(340/360 - 5/6) * 900 + 200 = 100, which gives 200,50,100
            ' back.
            Return Color.FromArgb(Me.A, maxChannel, minChannel, Component)
        Else
            ' This branch is reached only for H above 1 or NaN, both of which the constructors can
            ' store; the alpha value is kept with black.
            Return Color.FromArgb(Me.A, 0, 0, 0)
        End If

ErrorHandler:
        ' The handling matches FromRGB; on fall-through the result is the default empty Color.
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Function
#End Region 'Shared Methods
#Region " Constructors "

    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' The components are not clamped here, and alpha stays 255.
    ''' </summary>
    Public Sub New(ByVal h As Double, ByVal s As Double, ByVal b As Double)
        MyBase.new()
        _H = h
        _S = s
        _B = b

    End Sub

    Public Sub New(ByVal a As Byte, ByVal h As Double, ByVal s As Double, ByVal b As Double)
        MyBase.new()
        ' Alpha goes through its property, while the other components are stored unclamped.
        Me.A = a
        _H = h
        _S = s
        _B = b
    End Sub

#End Region 'Constructors

End Class
End Namespace
