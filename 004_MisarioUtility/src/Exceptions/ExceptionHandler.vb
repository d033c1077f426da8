Imports System.Threading

Namespace Exceptions

    ''' <summary>
    ''' Central exception sink: raises ExceptionHandled, writes to every logger, shows through every
    ''' publisher and copies the text to the clipboard when CopyToClipboard is set. It never throws.
    ''' </summary>
    Public Class ExceptionHandler
        Private Shared _Publishers As New List(Of ExceptionPublisher)
        Private Shared _Loggers As New List(Of ExceptionLogger)
        Private Shared _CopyToClipboard As Boolean

        Public Shared Event ExceptionHandled As ExceptionHandlingEventHandler

        Public Shared ReadOnly Property Publishers() As List(Of ExceptionPublisher)
            Get
                Return _Publishers
            End Get
        End Property

        Public Shared ReadOnly Property Loggers() As List(Of ExceptionLogger)
            Get
                Return _Loggers
            End Get
        End Property

        Public Shared Property CopyToClipboard() As Boolean
            Get
                Return _CopyToClipboard
            End Get
            Set(ByVal value As Boolean)
                _CopyToClipboard = value
            End Set
        End Property

        Public Shared Sub HandleException(ByVal ex As Exception)
            HandleException(ex, "")
        End Sub

        Public Shared Sub HandleException(ByVal ex As Exception, ByVal sAddlInfo As String)
            HandleException(ex, sAddlInfo, True)
        End Sub

        ''' <summary>
        ''' With bPublish False the exception is only logged, not shown.
        ''' </summary>
        Friend Shared Sub HandleException(ByVal ex As Exception, ByVal sAddlInfo As String, ByVal bPublish As Boolean)
            If ex Is Nothing Then Return
            Dim info As New ExceptionInfo(ex, sAddlInfo)
            Try
                RaiseEvent ExceptionHandled(New ExceptionHandlingEventArgs(info))
            Catch
            End Try
            For Each logger As ExceptionLogger In _Loggers.ToArray
                Try
                    logger.Log(info)
                Catch
                End Try
            Next
            If Not bPublish Then Return
            For Each publisher As ExceptionPublisher In _Publishers.ToArray
                Try
                    publisher.Publish(info)
                Catch
                End Try
            Next
            If _CopyToClipboard Then
                ' The clipboard needs a single-threaded apartment.
                Dim t As New Thread(Sub()
                                        Try
                                            Clipboard.SetText(info.ToString)
                                        Catch
                                        End Try
                                    End Sub)
                t.SetApartmentState(ApartmentState.STA)
                t.Start()
                t.Join()
            End If
        End Sub
    End Class

End Namespace
