''' <summary>
''' Remote task contract: call Execute, then read back the results, the error flag and the
''' exception.
''' </summary>
Public Interface IRemoteTaskWorker
    ReadOnly Property ResultText() As String
    ReadOnly Property ResultInt32() As Int32
    ReadOnly Property ResultXml() As String
    ReadOnly Property InError() As Boolean
    ReadOnly Property LastException() As Exception
    Function Execute() As Boolean
End Interface
