' Adapts an enumerator of EmailAddress so that it yields IEmailAddress. EmailAddressList uses it
' to satisfy an interface whose GetEnumerator must return IEnumerator(Of IEmailAddress). Every
' member forwards to the wrapped enumerator, so position, Reset and end-of-list behaviour are
' those of the inner enumerator.
Imports System.Collections.Generic

Namespace Net.Smtp
    Public Class EmailAddressEnumerator
        Implements IEnumerator(Of IEmailAddress)

        Private _InnerEnumerator As IEnumerator(Of EmailAddress)

        ''' <summary>
        ''' Widens the inner item to its interface type. No cast can fail, since EmailAddress
        ''' implements IEmailAddress.
        ''' </summary>
        Public ReadOnly Property Current() As IEmailAddress Implements IEnumerator(Of IEmailAddress).Current
            Get
                Return _InnerEnumerator.Current
            End Get
        End Property

        ''' <summary>
        ''' Non-generic Current, required by IEnumerator. It returns the same item, typed as Object.
        ''' </summary>
        Private ReadOnly Property _Current() As Object Implements IEnumerator.Current
            Get
                Return _InnerEnumerator.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return _InnerEnumerator.MoveNext
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _InnerEnumerator.Reset()
        End Sub

#Region " IDisposable Support "
        Private disposedValue As Boolean = False ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag makes repeat Dispose calls harmless, and the inner enumerator is disposed
            ' at most once. With disposing False, only the flag is set.
            If Not Me.disposedValue Then
                If disposing Then
                    _InnerEnumerator.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' The given enumerator now belongs to this wrapper: disposing the wrapper disposes it.
        ''' </summary>
        Public Sub New(ByVal enumerator As IEnumerator(Of EmailAddress))
            Me._InnerEnumerator = enumerator
        End Sub
    End Class
End Namespace
