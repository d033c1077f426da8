''' <summary>
''' The client of the vendor's update service (SOAP 1.1, document/literal), in the form wsdl.exe
''' writes. Every method sends the WebServiceCredentialsValue header when it is set; the service
''' refuses the calls that need it when it is missing or unknown. WebSvcHelpers creates instances.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 WebServiceBinding(Name:="srvSpankySoap", [Namespace]:=srvSpanky.ServiceNamespace)>
Partial Public Class srvSpanky
    Inherits SoapHttpClientProtocol

    Public Const ServiceNamespace As String = "http://tempuri.org/"

    Public WebServiceCredentialsValue As WebServiceCredentials

    Public Sub New()
        MyBase.New()
    End Sub


    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetPublicKey")>
    Public Function GetPublicKey() As String
        Dim results() As Object = Me.Invoke("GetPublicKey", New Object(-1) {})
        Return CType(results(0), String)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerByAcctInfo")>
    Public Function GetCustomerByAcctInfo(ByVal accountNumber As String, ByVal name As String, ByVal address As String, ByVal city As String, ByVal state As String, ByVal postalCode As String, ByVal country As String) As Customer
        Dim results() As Object = Me.Invoke("GetCustomerByAcctInfo", New Object() {accountNumber, name, address, city, state, postalCode, country})
        Return CType(results(0), Customer)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomer")>
    Public Function GetCustomer(ByVal customerID As String) As Customer
        Dim results() As Object = Me.Invoke("GetCustomer", New Object() {customerID})
        Return CType(results(0), Customer)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerRegistrationInfo")>
    Public Function GetCustomerRegistrationInfo(ByVal customerID As String) As Customer
        Dim results() As Object = Me.Invoke("GetCustomerRegistrationInfo", New Object() {customerID})
        Return CType(results(0), Customer)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SaveCustomer")>
    Public Function SaveCustomer(ByVal customer As Customer) As Boolean
        Dim results() As Object = Me.Invoke("SaveCustomer", New Object() {customer})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "DeleteCustomer")>
    Public Function DeleteCustomer(ByVal customerID As String) As Boolean
        Dim results() As Object = Me.Invoke("DeleteCustomer", New Object() {customerID})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerUpdateSettings")>
    Public Function GetCustomerUpdateSettings(ByVal customerID As String) As CustomerUpdateSetting()
        Dim results() As Object = Me.Invoke("GetCustomerUpdateSettings", New Object() {customerID})
        Return CType(results(0), CustomerUpdateSetting())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SetCustomerUpdateSettings")>
    Public Sub SetCustomerUpdateSettings(ByVal settings As CustomerUpdateSetting)
        Me.Invoke("SetCustomerUpdateSettings", New Object() {settings})
    End Sub

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "IsCustomerBlacklisted")>
    Public Function IsCustomerBlacklisted(ByVal customerID As String, ByVal computerName As String) As Boolean
        Dim results() As Object = Me.Invoke("IsCustomerBlacklisted", New Object() {customerID, computerName})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerUpdateFiles")>
    Public Function GetCustomerUpdateFiles(ByVal customerID As String) As CustomerUpdateFile3()
        Dim results() As Object = Me.Invoke("GetCustomerUpdateFiles", New Object() {customerID})
        Return CType(results(0), CustomerUpdateFile3())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerUpdateFiles2")>
    Public Function GetCustomerUpdateFiles2(ByVal customerID As String) As CustomerUpdateFile4()
        Dim results() As Object = Me.Invoke("GetCustomerUpdateFiles2", New Object() {customerID})
        Return CType(results(0), CustomerUpdateFile4())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "IsOkToDownloadUpdate")>
    Public Function IsOkToDownloadUpdate(ByVal customerID As String, ByVal productUpdateID As String, ByRef WaitUntilDate As Date) As Boolean
        Dim results() As Object = Me.Invoke("IsOkToDownloadUpdate", New Object() {customerID, productUpdateID, WaitUntilDate})
        WaitUntilDate = CType(results(1), Date)
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "AddProductUpdateDownload")>
    Public Function AddProductUpdateDownload(ByVal customerID As String, ByVal productUpdateID As String) As Boolean
        Dim results() As Object = Me.Invoke("AddProductUpdateDownload", New Object() {customerID, productUpdateID})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "AddProductUpdateInstallation")>
    Public Function AddProductUpdateInstallation(ByVal customerID As String, ByVal productUpdateID As String, ByVal computerName As String, ByVal dateInstalled As Date) As Boolean
        Dim results() As Object = Me.Invoke("AddProductUpdateInstallation", New Object() {customerID, productUpdateID, computerName, dateInstalled})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetProductUpdateDocumentationMHTML")>
    Public Function GetProductUpdateDocumentationMHTML(ByVal productUpdateID As String) As String
        Dim results() As Object = Me.Invoke("GetProductUpdateDocumentationMHTML", New Object() {productUpdateID})
        Return CType(results(0), String)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetProductUpdateDocumentationMHTML2")>
    Public Function GetProductUpdateDocumentationMHTML2(ByVal productUpdateID As String) As Byte()
        Dim results() As Object = Me.Invoke("GetProductUpdateDocumentationMHTML2", New Object() {productUpdateID})
        Return CType(results(0), Byte())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetLicense")>
    Public Function GetLicense(ByVal customerID As String) As Byte()
        Dim results() As Object = Me.Invoke("GetLicense", New Object() {customerID})
        Return CType(results(0), Byte())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetLicense2")>
    Public Function GetLicense2(ByVal customerID As String, ByVal version As String) As Byte()
        Dim results() As Object = Me.Invoke("GetLicense2", New Object() {customerID, version})
        Return CType(results(0), Byte())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerComputers")>
    Public Function GetCustomerComputers(ByVal customerID As String) As CustomerComputer()
        Dim results() As Object = Me.Invoke("GetCustomerComputers", New Object() {customerID})
        Return CType(results(0), CustomerComputer())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerComputer")>
    Public Function GetCustomerComputer(ByVal customerID As String, ByVal computerName As String) As CustomerComputer
        Dim results() As Object = Me.Invoke("GetCustomerComputer", New Object() {customerID, computerName})
        Return CType(results(0), CustomerComputer)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SetCustomerComputers")>
    Public Function SetCustomerComputers(ByVal computers As CustomerComputer()) As Boolean
        Dim results() As Object = Me.Invoke("SetCustomerComputers", New Object() {computers})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SetCustomerComputer")>
    Public Function SetCustomerComputer(ByVal computer As CustomerComputer) As Boolean
        Dim results() As Object = Me.Invoke("SetCustomerComputer", New Object() {computer})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SetCustomerComputerConstraints")>
    Public Function SetCustomerComputerConstraints(ByVal computerName As String, ByVal constraints As String(), ByVal keys As String()(), ByVal values As String()()) As Boolean
        Dim results() As Object = Me.Invoke("SetCustomerComputerConstraints", New Object() {computerName, constraints, keys, values})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SetCustomerSQLServerVersion")>
    Public Sub SetCustomerSQLServerVersion(ByVal customerID As String, ByVal serverName As String, ByVal sqlServerVersion As String, ByVal databaseSizeMB As Integer)
        Me.Invoke("SetCustomerSQLServerVersion", New Object() {customerID, serverName, sqlServerVersion, databaseSizeMB})
    End Sub

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerProducts")>
    Public Function GetCustomerProducts(ByVal customerID As String) As CustomerProduct()
        Dim results() As Object = Me.Invoke("GetCustomerProducts", New Object() {customerID})
        Return CType(results(0), CustomerProduct())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetProductFiles")>
    Public Function GetProductFiles() As ProductFile()
        Dim results() As Object = Me.Invoke("GetProductFiles", New Object(-1) {})
        Return CType(results(0), ProductFile())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerProductFiles")>
    Public Function GetCustomerProductFiles(ByVal customerID As String) As CustomerProductFile()
        Dim results() As Object = Me.Invoke("GetCustomerProductFiles", New Object() {customerID})
        Return CType(results(0), CustomerProductFile())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerProductFilesForComputer")>
    Public Function GetCustomerProductFilesForComputer(ByVal customerID As String, ByVal computerName As String) As CustomerProductFile()
        Dim results() As Object = Me.Invoke("GetCustomerProductFilesForComputer", New Object() {customerID, computerName})
        Return CType(results(0), CustomerProductFile())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SetCustomerProductFiles")>
    Public Function SetCustomerProductFiles(ByVal files As CustomerProductFile()) As Boolean
        Dim results() As Object = Me.Invoke("SetCustomerProductFiles", New Object() {files})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetFutureServerDownTime")>
    Public Function GetFutureServerDownTime(ByVal customerID As String) As ServerDownTime()
        Dim results() As Object = Me.Invoke("GetFutureServerDownTime", New Object() {customerID})
        Return CType(results(0), ServerDownTime())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetMessagesForCustomer")>
    Public Function GetMessagesForCustomer(ByVal customerID As String) As DusMessage()
        Dim results() As Object = Me.Invoke("GetMessagesForCustomer", New Object() {customerID})
        Return CType(results(0), DusMessage())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetUndeliveredMessagesForCustomer")>
    Public Function GetUndeliveredMessagesForCustomer(ByVal customerID As String) As DusMessage()
        Dim results() As Object = Me.Invoke("GetUndeliveredMessagesForCustomer", New Object() {customerID})
        Return CType(results(0), DusMessage())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SetMessageDeliveredForCustomer")>
    Public Sub SetMessageDeliveredForCustomer(ByVal customerID As String, ByVal dusMessageID As String)
        Me.Invoke("SetMessageDeliveredForCustomer", New Object() {customerID, dusMessageID})
    End Sub

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetCustomerRemoteTasks")>
    Public Function GetCustomerRemoteTasks(ByVal customerID As String, ByVal computerName As String) As CustomerRemoteTask()
        Dim results() As Object = Me.Invoke("GetCustomerRemoteTasks", New Object() {customerID, computerName})
        Return CType(results(0), CustomerRemoteTask())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "AddRemoteTaskDownload")>
    Public Function AddRemoteTaskDownload(ByVal customerID As String, ByVal remoteTaskID As String) As Boolean
        Dim results() As Object = Me.Invoke("AddRemoteTaskDownload", New Object() {customerID, remoteTaskID})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "AddCustomerRemoteTaskResult")>
    Public Function AddCustomerRemoteTaskResult(ByVal result As CustomerRemoteTaskResult) As Boolean
        Dim results() As Object = Me.Invoke("AddCustomerRemoteTaskResult", New Object() {result})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetProductUpdate")>
    Public Function GetProductUpdate(ByVal productUpdateID As String) As ProductUpdate
        Dim results() As Object = Me.Invoke("GetProductUpdate", New Object() {productUpdateID})
        Return CType(results(0), ProductUpdate)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SaveProductUpdate")>
    Public Function SaveProductUpdate(ByVal update As ProductUpdate) As Boolean
        Dim results() As Object = Me.Invoke("SaveProductUpdate", New Object() {update})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "DeleteProductUpdate")>
    Public Function DeleteProductUpdate(ByVal productUpdateID As String) As Boolean
        Dim results() As Object = Me.Invoke("DeleteProductUpdate", New Object() {productUpdateID})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SetProductUpdateFileDate")>
    Public Function SetProductUpdateFileDate(ByVal productUpdateID As String, ByVal fileDate As Date) As Boolean
        Dim results() As Object = Me.Invoke("SetProductUpdateFileDate", New Object() {productUpdateID, fileDate})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetProductBuildsByUpdate")>
    Public Function GetProductBuildsByUpdate(ByVal productUpdateID As String) As ProductBuild()
        Dim results() As Object = Me.Invoke("GetProductBuildsByUpdate", New Object() {productUpdateID})
        Return CType(results(0), ProductBuild())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SaveProductBuildsByUpdate")>
    Public Function SaveProductBuildsByUpdate(ByVal productUpdateID As String, ByVal builds As ProductBuild()) As Boolean
        Dim results() As Object = Me.Invoke("SaveProductBuildsByUpdate", New Object() {productUpdateID, builds})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetProductIssue")>
    Public Function GetProductIssue(ByVal productIssueID As String) As ProductIssue
        Dim results() As Object = Me.Invoke("GetProductIssue", New Object() {productIssueID})
        Return CType(results(0), ProductIssue)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "SaveProductIssue")>
    Public Function SaveProductIssue(ByVal issue As ProductIssue) As Boolean
        Dim results() As Object = Me.Invoke("SaveProductIssue", New Object() {issue})
        Return CType(results(0), Boolean)
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetAquariumMediaKeys")>
    Public Function GetAquariumMediaKeys(ByVal customerID As String) As AquariumMediaKey()
        Dim results() As Object = Me.Invoke("GetAquariumMediaKeys", New Object() {customerID})
        Return CType(results(0), AquariumMediaKey())
    End Function

    <SoapHeader("WebServiceCredentialsValue"), SoapDocumentMethod(srvSpanky.ServiceNamespace & "GetAquariumMediaFileSources")>
    Public Function GetAquariumMediaFileSources(ByVal customerID As String) As AquariumMediaFileSource()
        Dim results() As Object = Me.Invoke("GetAquariumMediaFileSources", New Object() {customerID})
        Return CType(results(0), AquariumMediaFileSource())
    End Function

End Class
