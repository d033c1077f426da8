Namespace Exceptions

    ''' <summary>
    ''' Shows a handled exception to the user; ExceptionHandler calls Publish for each one.
    ''' </summary>
    Public MustInherit Class ExceptionPublisher

        Public Sub Publish(ByVal info As ExceptionInfo)
            OnDisplayException(info)
        End Sub

        Protected MustOverride Sub OnDisplayException(ByVal info As ExceptionInfo)

    End Class

    ''' <summary>
    ''' Records a handled exception; ExceptionHandler calls Log for each one.
    ''' </summary>
    Public MustInherit Class ExceptionLogger

        Public MustOverride Sub Log(ByVal info As ExceptionInfo)

    End Class

End Namespace
