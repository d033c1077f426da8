Imports System.Text

Namespace IO

    ''' <summary>
    ''' A growable byte buffer. Text goes in and out as UTF-8.
    ''' </summary>
    Public Class Buffer
        Private _Stream As New System.IO.MemoryStream

        Public ReadOnly Property Bytes() As Byte()
            Get
                Return _Stream.ToArray
            End Get
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                Return CInt(_Stream.Length)
            End Get
        End Property

        Public Sub AppendBytes(ByVal b As Byte)
            _Stream.WriteByte(b)
        End Sub

        Public Sub AppendBytes(ByVal b As Byte())
            AppendBytes(b, 0, b.Length)
        End Sub

        Public Sub AppendBytes(ByVal b As Byte(), ByVal offset As Integer, ByVal count As Integer)
            _Stream.Write(b, offset, count)
        End Sub

        Public Function ToBase64() As String
            Return Convert.ToBase64String(Bytes)
        End Function

        Public Overrides Function ToString() As String
            Return Encoding.UTF8.GetString(Bytes)
        End Function

        Public Shared Function FromBase64(ByVal s As String) As Buffer
            Return New Buffer(Convert.FromBase64String(s))
        End Function

        Public Shared Function FromString(ByVal s As String) As Buffer
            Return New Buffer(Encoding.UTF8.GetBytes(s))
        End Function

        Public Sub New()
        End Sub

        Public Sub New(ByVal b As Byte())
            AppendBytes(b)
        End Sub
    End Class

    ''' <summary>
    ''' A StringWriter that reports the given encoding, so an XmlTextWriter declares it.
    ''' </summary>
    Public Class StringWriterWithEncoding
        Inherits System.IO.StringWriter
        Private _Encoding As Encoding

        Public Overrides ReadOnly Property Encoding() As Encoding
            Get
                Return _Encoding
            End Get
        End Property

        Public Sub New(ByVal sb As StringBuilder, ByVal enc As Encoding)
            MyBase.New(sb)
            _Encoding = enc
        End Sub
    End Class

End Namespace
