''' <summary>
''' Shared read-only properties read the customer ID and the "WebSvcPassword" property value from
''' Globals.DPDat on each access, so they reflect that object's current state rather than cached
''' copies.
''' </summary>
Public Class RegistrationTicket

    Public Shared ReadOnly Property CustomerID As String
        Get
            Return Globals.DPDat.CustomerID
        End Get
    End Property

    Public Shared ReadOnly Property CustomerToken As String
        Get
            Return Globals.DPDat.GetPropertyValue("WebSvcPassword")
        End Get
    End Property

    Public Shared Function StartRegistration() As Boolean

    End Function
End Class
