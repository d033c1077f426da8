' Stand-in for the vendor's update web service: the web methods the program calls, answered from
' the XML data files in DataDir (see data/README.txt), storing there what the program sends.

''' <summary>One enrolled customer of the stand-in: the account details the enrolment looks up.</summary>
Public Class Account
    Public AccountNumber As String
    Public WebSvcPassword As String
    Public Blacklisted As Boolean
    Public Customer As Customer
End Class

<WebService([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class Service
    Inherits WebService

    Public Shared DataDir As String, BaseUrl As String
    Private Shared ReadOnly DataLock As New Object()
    Public WebServiceCredentialsValue As WebServiceCredentials

#Region "Data files"
    ''' <summary>Each data file is an XML array of one type, all in the service's namespace.</summary>
    Private Shared Function Serializer(Of T)() As XmlSerializer
        Return New XmlSerializer(GetType(T()), srvSpanky.ServiceNamespace)
    End Function

    Private Shared Function Load(Of T)(name As String) As List(Of T)
        Dim file As String = Path.Combine(DataDir, name)
        SyncLock DataLock
            If Not IO.File.Exists(file) Then Return New List(Of T)()
            Using s As Stream = IO.File.OpenRead(file)
                Return New List(Of T)(CType(Serializer(Of T)().Deserialize(s), T()))
            End Using
        End SyncLock
    End Function

    Private Shared Sub Save(Of T)(name As String, items As IEnumerable(Of T))
        SyncLock DataLock
            Using s As Stream = IO.File.Create(Path.Combine(DataDir, name))
                Serializer(Of T)().Serialize(s, items.ToArray(), New XmlSerializerNamespaces({New System.Xml.XmlQualifiedName("", srvSpanky.ServiceNamespace)}))
            End Using
        End SyncLock
    End Sub

    ''' <summary>Replaces the entries that match with the new ones and saves the file.</summary>
    Private Shared Sub Store(Of T)(name As String, newItems As IEnumerable(Of T), sameAs As Func(Of T, T, Boolean))
        SyncLock DataLock
            Dim items As List(Of T) = Load(Of T)(name)
            items.RemoveAll(Function(old) newItems.Any(Function(n) sameAs(old, n)))
            items.AddRange(newItems)
            Save(name, items)
        End SyncLock
    End Sub

    ''' <summary>Appends one line (time, method, values, tab-separated) to received/method.txt.</summary>
    Private Shared Sub Record(method As String, ParamArray values() As String)
        SyncLock DataLock
            Directory.CreateDirectory(Path.Combine(DataDir, "received"))
            File.AppendAllText(Path.Combine(DataDir, "received", method & ".txt"),
                               DateTime.UtcNow.ToString("o") & vbTab & String.Join(vbTab, values) & vbLf)
        End SyncLock
    End Sub

    Private Shared Function Recorded(method As String) As IEnumerable(Of String())
        Dim file As String = Path.Combine(DataDir, "received", method & ".txt")
        If Not IO.File.Exists(file) Then Return New String()() {}
        Return IO.File.ReadAllLines(file).Select(Function(l) l.Split(CChar(vbTab)))
    End Function

    Private Shared Function Same(a As String, b As String) As Boolean
        Return String.Equals(If(a, "").Trim(), If(b, "").Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function ServerKey() As RSACryptoServiceProvider
        Dim rsa As New RSACryptoServiceProvider() With {.PersistKeyInCsp = False}
        rsa.FromXmlString(File.ReadAllText(Path.Combine(DataDir, "serverkey.xml")))
        Return rsa
    End Function
#End Region

#Region "Credentials"
    Private Shared Function Refuse(message As String) As SoapException
        Return New SoapException(message, SoapException.ClientFaultCode)
    End Function

    ''' <summary>
    ''' Decrypts the credentials header with the server's private key and returns the account
    ''' whose customer ID and password it holds. Refuses a missing header, one that does not
    ''' decrypt, unknown credentials, and a customerID that is not the caller's own.
    ''' </summary>
    Private Function Authenticate(Optional customerID As String = Nothing) As Account
        Dim c As WebServiceCredentials = WebServiceCredentialsValue
        If c Is Nothing Then Throw Refuse("Credentials are required.")
        Dim fields As New List(Of String)()
        Try
            Using rsa As RSACryptoServiceProvider = ServerKey()
                For Each f As String In {c.Username, c.Password, c.ComputerName, c.Guid}
                    fields.Add(Text.Encoding.UTF8.GetString(rsa.Decrypt(Convert.FromBase64String(If(f, "")), False)))
                Next
            End Using
        Catch ex As Exception When TypeOf ex Is CryptographicException OrElse TypeOf ex Is FormatException
            Throw Refuse("The credentials could not be read.")
        End Try
        Dim acct As Account = Load(Of Account)("accounts.xml").FirstOrDefault(
            Function(a) a.Customer.ID = fields(0) AndAlso a.WebSvcPassword = fields(1))
        If acct Is Nothing Then Throw Refuse("Unknown credentials.")
        If customerID IsNot Nothing AndAlso Not Same(customerID, acct.Customer.ID) Then Throw Refuse("Not this caller's customer.")
        Return acct
    End Function
#End Region

#Region "Customer and enrolment"
    <WebMethod()>
    Public Function GetPublicKey() As String
        Using rsa As RSACryptoServiceProvider = ServerKey()
            Return rsa.ToXmlString(False)
        End Using
    End Function

    <WebMethod()>
    Public Function GetCustomerByAcctInfo(accountNumber As String, name As String, address As String, city As String,
                                          state As String, postalCode As String, country As String) As Customer
        Dim acct As Account = Load(Of Account)("accounts.xml").FirstOrDefault(
            Function(a) Same(a.AccountNumber, accountNumber) AndAlso Same(a.Customer.Name, name) AndAlso
                        Same(a.Customer.PostalCode, postalCode) AndAlso Same(a.Customer.Country, country))
        Return If(acct Is Nothing, Nothing, acct.Customer)
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerRegistrationInfo(customerID As String) As Customer
        Return Authenticate(customerID).Customer
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomer(customerID As String) As Customer
        Return Authenticate(customerID).Customer
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function IsCustomerBlacklisted(customerID As String, computerName As String) As Boolean
        Return Authenticate(customerID).Blacklisted
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetLicense2(customerID As String, version As String) As Byte()
        Authenticate(customerID)
        Throw Refuse("No licence is issued to this customer.")
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetLicense(customerID As String) As Byte()
        Return GetLicense2(customerID, Nothing)
    End Function
#End Region

#Region "Update settings"
    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerUpdateSettings(customerID As String) As CustomerUpdateSetting()
        Authenticate(customerID)
        Return Load(Of CustomerUpdateSetting)("settings.xml").Where(Function(s) Same(s.CustomerID, customerID)).ToArray()
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Sub SetCustomerUpdateSettings(settings As CustomerUpdateSetting)
        Authenticate(settings.CustomerID)
        If String.IsNullOrEmpty(settings.ID) Then settings.ID = Guid.NewGuid().ToString()
        settings.DateUpdated = DateTime.UtcNow
        Store("settings.xml", {settings}, Function(a, b) Same(a.CustomerID, b.CustomerID) AndAlso Same(a.ComputerName, b.ComputerName))
    End Sub
#End Region

#Region "Products, update files and downloads"
    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerProducts(customerID As String) As CustomerProduct()
        Authenticate(customerID)
        Return Load(Of CustomerProduct)("customerproducts.xml").Where(Function(p) Same(p.CustomerID, customerID)).ToArray()
    End Function

    ''' <summary>
    ''' The update files of the customer's products. A relative FileURL is made absolute on this
    ''' service's /files/, and size and date come from the file there when it exists.
    ''' </summary>
    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerUpdateFiles2(customerID As String) As CustomerUpdateFile4()
        Dim products As CustomerProduct() = GetCustomerProducts(customerID)
        Dim files As CustomerUpdateFile4() = Load(Of CustomerUpdateFile4)("updatefiles.xml").Where(
            Function(f) products.Any(Function(p) Same(p.ProductID, f.ProductID))).ToArray()
        For Each f As CustomerUpdateFile4 In files
            If Not Uri.IsWellFormedUriString(f.FileURL, UriKind.Absolute) Then f.FileURL = BaseUrl & "files/" & Uri.EscapeDataString(f.FileName)
            Dim local As New FileInfo(Path.Combine(DataDir, "files", f.FileName))
            If local.Exists Then f.FileSize = local.Length : f.FileDate = local.LastWriteTimeUtc
        Next
        Return files
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function IsOkToDownloadUpdate(customerID As String, productUpdateID As String, ByRef WaitUntilDate As Date) As Boolean
        Dim known As Boolean = GetCustomerUpdateFiles2(customerID).Any(Function(f) Same(f.ProductUpdateID, productUpdateID))
        Dim down As ServerDownTime = CurrentDownTime()
        WaitUntilDate = If(Not known, Date.MaxValue, If(down Is Nothing, DateTime.Now, down.EndTime))
        Return known AndAlso down Is Nothing
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function AddProductUpdateDownload(customerID As String, productUpdateID As String) As Boolean
        Authenticate(customerID)
        Record("AddProductUpdateDownload", customerID, productUpdateID)
        Return True
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function AddProductUpdateInstallation(customerID As String, productUpdateID As String, computerName As String, dateInstalled As Date) As Boolean
        Authenticate(customerID)
        Record("AddProductUpdateInstallation", customerID, productUpdateID, computerName, dateInstalled.ToString("o"))
        Return True
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetProductUpdateDocumentationMHTML2(productUpdateID As String) As Byte()
        Authenticate()
        Dim file As String = Path.Combine(DataDir, "docs", Path.GetFileName(productUpdateID) & ".mht")
        Return If(IO.File.Exists(file), IO.File.ReadAllBytes(file), Nothing)
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetProductUpdateDocumentationMHTML(productUpdateID As String) As String
        Dim bytes() As Byte = GetProductUpdateDocumentationMHTML2(productUpdateID)
        Return If(bytes Is Nothing, Nothing, Text.Encoding.UTF8.GetString(bytes))
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetProductFiles() As ProductFile()
        Authenticate()
        Return Load(Of ProductFile)("productfiles.xml").ToArray()
    End Function
#End Region

#Region "Computers"
    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerComputers(customerID As String) As CustomerComputer()
        Authenticate(customerID)
        Return Load(Of CustomerComputer)("computers.xml").Where(Function(c) Same(c.CustomerID, customerID)).ToArray()
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerComputer(customerID As String, computerName As String) As CustomerComputer
        Return GetCustomerComputers(customerID).FirstOrDefault(Function(c) Same(c.ComputerName, computerName))
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function SetCustomerComputers(computers As CustomerComputer()) As Boolean
        Dim acct As Account = Authenticate()
        For Each c As CustomerComputer In computers
            If Not Same(c.CustomerID, acct.Customer.ID) Then Throw Refuse("Not this caller's customer.")
            c.DateUpdated = DateTime.UtcNow
        Next
        Store("computers.xml", computers, Function(a, b) Same(a.CustomerID, b.CustomerID) AndAlso Same(a.ComputerName, b.ComputerName))
        Return True
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function SetCustomerComputer(computer As CustomerComputer) As Boolean
        Return SetCustomerComputers({computer})
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function SetCustomerComputerConstraints(computerName As String, constraints As String(), keys As String()(), values As String()()) As Boolean
        Dim acct As Account = Authenticate()
        For i As Integer = 0 To If(constraints, {}).Length - 1
            For j As Integer = 0 To keys(i).Length - 1
                Record("SetCustomerComputerConstraints", acct.Customer.ID, computerName, constraints(i), keys(i)(j), values(i)(j))
            Next
        Next
        Return True
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Sub SetCustomerSQLServerVersion(customerID As String, serverName As String, sqlServerVersion As String, databaseSizeMB As Integer)
        Authenticate(customerID)
        Record("SetCustomerSQLServerVersion", customerID, serverName, sqlServerVersion, databaseSizeMB.ToString())
    End Sub

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerProductFiles(customerID As String) As CustomerProductFile()
        Authenticate(customerID)
        Return Load(Of CustomerProductFile)("customerproductfiles.xml").Where(Function(f) Same(f.CustomerID, customerID)).ToArray()
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerProductFilesForComputer(customerID As String, computerName As String) As CustomerProductFile()
        Return GetCustomerProductFiles(customerID).Where(Function(f) Same(f.ComputerName, computerName)).ToArray()
    End Function

    ''' <summary>The files replace all that was stored for the same customer and computer.</summary>
    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function SetCustomerProductFiles(files As CustomerProductFile()) As Boolean
        Dim acct As Account = Authenticate()
        If files.Any(Function(f) Not Same(f.CustomerID, acct.Customer.ID)) Then Throw Refuse("Not this caller's customer.")
        Store("customerproductfiles.xml", files, Function(a, b) Same(a.CustomerID, b.CustomerID) AndAlso Same(a.ComputerName, b.ComputerName))
        Return True
    End Function
#End Region

#Region "Down times, messages and remote tasks"
    Private Shared Function CurrentDownTime() As ServerDownTime
        Return Load(Of ServerDownTime)("downtime.xml").FirstOrDefault(Function(d) d.StartTime <= DateTime.Now AndAlso d.EndTime >= DateTime.Now)
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetFutureServerDownTime(customerID As String) As ServerDownTime()
        Authenticate(customerID)
        Return Load(Of ServerDownTime)("downtime.xml").Where(Function(d) d.EndTime >= DateTime.Now).ToArray()
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetMessagesForCustomer(customerID As String) As DusMessage()
        Authenticate(customerID)
        Return Load(Of DusMessage)("messages.xml").ToArray()
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetUndeliveredMessagesForCustomer(customerID As String) As DusMessage()
        Dim delivered = Recorded("SetMessageDeliveredForCustomer").Where(Function(r) Same(r(1), customerID)).Select(Function(r) r(2)).ToList()
        Return GetMessagesForCustomer(customerID).Where(Function(m) Not delivered.Any(Function(d) Same(d, m.ID))).ToArray()
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Sub SetMessageDeliveredForCustomer(customerID As String, dusMessageID As String)
        Authenticate(customerID)
        Record("SetMessageDeliveredForCustomer", customerID, dusMessageID)
    End Sub

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function GetCustomerRemoteTasks(customerID As String, computerName As String) As CustomerRemoteTask()
        Authenticate(customerID)
        Return Load(Of CustomerRemoteTask)("remotetasks.xml").Where(
            Function(t) Same(t.CustomerID, customerID) AndAlso (String.IsNullOrEmpty(t.ComputerName) OrElse Same(t.ComputerName, computerName))).ToArray()
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function AddRemoteTaskDownload(customerID As String, remoteTaskID As String) As Boolean
        Authenticate(customerID)
        Record("AddRemoteTaskDownload", customerID, remoteTaskID)
        Return True
    End Function

    <WebMethod(), SoapHeader("WebServiceCredentialsValue")>
    Public Function AddCustomerRemoteTaskResult(result As CustomerRemoteTaskResult) As Boolean
        Authenticate(result.CustomerID)
        Record("AddCustomerRemoteTaskResult", result.CustomerID, result.RemoteTaskID, result.ComputerName, result.Succeeded.ToString(), result.Result)
        Return True
    End Function
#End Region

End Class
