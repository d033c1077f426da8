Namespace Crypto

    ''' <summary>
    ''' One DER-encoded ASN.1 element: its tag, its content bytes and, for a constructed element
    ''' (SEQUENCE, SET, context tags), the elements it contains.
    ''' </summary>
    Public Class ASN1
        Private _Tag As Byte
        Private _Value As Byte()
        Private _Nodes As New List(Of ASN1)

        Public ReadOnly Property Tag() As Byte
            Get
                Return _Tag
            End Get
        End Property

        Public ReadOnly Property Value() As Byte()
            Get
                Return _Value
            End Get
        End Property

        Public ReadOnly Property Nodes() As List(Of ASN1)
            Get
                Return _Nodes
            End Get
        End Property

        Private Sub New(ByVal data As Byte(), ByRef pos As Integer)
            _Tag = data(pos)
            Dim len As Integer = data(pos + 1)
            pos += 2
            If len > &H7F Then
                Dim n As Integer = len And &H7F
                len = 0
                For i As Integer = 1 To n
                    len = (len << 8) Or data(pos)
                    pos += 1
                Next
            End If
            ReDim _Value(len - 1)
            Array.Copy(data, pos, _Value, 0, len)
            If (_Tag And &H20) <> 0 Then
                Dim p As Integer = 0
                While p < len
                    _Nodes.Add(New ASN1(_Value, p))
                End While
            End If
            pos += len
        End Sub

        Public Sub New(ByVal data As Byte())
            Me.New(data, 0)
        End Sub
    End Class

End Namespace
