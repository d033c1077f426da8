' Shared application state for the updater, with helpers built on it. Initialize must run first.
' It loads the settings, writes out the embedded DP.DAT if it is missing, loads or creates the
' update key pair from that file, installs the TLS certificate check and opens the data cache.
' After that, the web-service helpers read proxy settings from IniSettings and downtime windows
' from the cache. The signed-file helpers sign with _Priv and verify with _Pub. DebugEvent sends
' diagnostic text to a lazily created log form, and only while DebugMode is on.
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Net
Imports System.Net.Security


Imports Misario.BITS
Imports Misario.Utility
Imports Misario.Utility.Exceptions
Imports Misario.Utility.IO
Imports Misario.Utility.Data
Imports Misario.Utility.Data.Cache
Imports Misario.Utility.Crypto
Imports Misario.Web.Services
Imports Misario.Web.Services.SpankyWebSvc


Public Class Globals

    ''' <summary>
    ''' Set once by Initialize and read by every helper that needs the customer ID, the service
    ''' password or the update keys, so any call before Initialize finds it Nothing.
    ''' </summary>
    Private Shared _DPDat As DPDat
    ''' <summary>
    ''' Stays Nothing if the cache directory could not be created, and GetCacheData then returns the
    ''' default value instead of failing.
    ''' </summary>
    Private Shared WithEvents _DataCache As CacheManager
    Private Shared WithEvents _IniSettings As INISettings
    ''' <summary>
    ''' Filled on the first successful GetPublicKey call and reused afterwards; it stays empty after
    ''' a failure, so the next SetWebSvcCredentials call tries again.
    ''' </summary>
    Private Shared _ServerKey As String = ""
    Private Shared _SupportMode As Boolean = False
    Private Shared _DebugMode As Boolean = False
    Private Shared _AllowWTS As Boolean = False
    Private Shared _Initialized As Boolean = False
    ''' <summary>
    ''' One lock shared by the signed-file read and write, so a reader never sees a file that
    ''' another thread is still rewriting through these helpers.
    ''' </summary>
    Private Shared _SyncObject As New Object
    Private Shared WithEvents _DebugLog As frmDebugLog = Nothing
    ''' <summary>
    ''' The key pair is filled by GetLocalSecurityTokens through RefreshDPDatIfNeeded, and is either
    ''' read from DP.DAT or newly generated there.
    ''' </summary>
    Private Shared _Priv As PrivateKey = Nothing
    Private Shared _Pub As PublicKey = Nothing
#Region " Public Members "

    Public Shared ReadOnly Property Initialized() As Boolean
        Get
            Return _Initialized
        End Get
    End Property

    Public Shared Property AllowWTS() As Boolean
        Get
            Return _AllowWTS
        End Get
        Set(ByVal value As Boolean)
            _AllowWTS = value
        End Set
    End Property

    Public Shared Property DebugMode() As Boolean
        Get
            Return _DebugMode
        End Get
        Set(ByVal value As Boolean)
            ' DebugMode and SupportMode both set the same CopyToClipboard flag, so whichever
            ' property was set last decides its value.
            _DebugMode = value
            ExceptionHandler.CopyToClipboard = value

        End Set
    End Property

    Public Shared Property SupportMode() As Boolean
        Get
            SupportMode = _SupportMode
        End Get
        Set(ByVal value As Boolean)
            _SupportMode = value
            ExceptionHandler.CopyToClipboard = value
        End Set
    End Property

    Friend Shared ReadOnly Property DPDat() As DPDat
        Get
            Return _DPDat
        End Get
    End Property

    Friend Shared ReadOnly Property DataCache() As CacheManager
        Get
            Return _DataCache
        End Get
    End Property

    Public Shared ReadOnly Property IniSettings() As INISettings
        Get
            Return _IniSettings
        End Get
    End Property


    ''' <summary>
    ''' Encrypts the credentials with the server's public key and attaches them to the given proxy.
    ''' Every failure is swallowed, so the caller only learns of a problem when a later service call
    ''' is rejected.
    ''' </summary>
    Friend Shared Sub SetWebSvcCredentials(ByVal svc As Misario.Web.Services.SpankyWebSvc.srvSpanky)
        Try
            If Len(_ServerKey) = 0 Then
                Try
                    ' The key is requested once per process and then kept in _ServerKey for all
                    ' later proxies.
                    _ServerKey = svc.GetPublicKey()
                Catch ex As Exception
                    If SupportMode Then ExceptionHandler.HandleException(ex)
                End Try
            End If
            ' Without a server key no credentials are attached, and the proxy goes out as it is.
            If Len(_ServerKey) > 0 Then
                Dim svccred As New Web.Services.SpankyWebSvc.WebServiceCredentials
                svccred.ComputerName = My.Computer.Name.ToUpper
                ' A fresh GUID is made on every call, so each proxy carries its own value even
                ' when the other fields match.
                svccred.Guid = System.Guid.NewGuid.ToString
                svccred.Username = DPDat.CustomerID
                svccred.Password = DPDat.GetPropertyValue("WebSvcPassword")
                svccred.Encrypt(_ServerKey)

                svc.WebServiceCredentialsValue = svccred
            End If
        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Wraps the ByRef overload for callers that only need the yes or no answer and throws the
    ''' description and end time away.
    ''' </summary>
    Public Shared Function IsServerDownTime() As Boolean

        Dim s As String = ""
        Dim dtEnd As DateTime = Nothing
        Return IsServerDownTime(s, dtEnd)

    End Function

    ''' <summary>
    ''' Writes are done only when DebugMode is on. The function never assigns its result, so it
    ''' returns False on every path.
    ''' </summary>
    Public Shared Function DebugEvent(ByVal sEventMsg As String) As Boolean

        Try
            If DebugMode Then
                If _DebugLog Is Nothing Then
                    ' The form must be created on the UI thread. A call from any other thread
                    ' re-posts itself to the stored UI context and returns, and the posted call
                    ' then builds the form and logs the message. If no context has been recorded,
                    ' the form is created on the calling thread.
                    If frmDebugLog.UIContext IsNot Nothing AndAlso Threading.Thread.CurrentThread IsNot frmDebugLog.UIThread Then
                        frmDebugLog.UIContext.Post(Sub(state) DebugEvent(CStr(state)), sEventMsg)
                        Return False
                    End If
                    _DebugLog = New frmDebugLog
                    _DebugLog.Show()
                End If
                ' When the form is closed, _DebugLog_FormClosed clears the reference, so the next
                ' event opens a new form.
                _DebugLog.LogEvent(sEventMsg)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Scans the cached downtime list and returns True for the first window that contains the
    ''' current time. Both ends count as inside: for a window from 10:00 to 11:00, 11:00 still
    ''' matches. If there is no match, no cache, or an error, the result is False and the ByRef
    ''' arguments are left as they were.
    ''' </summary>
    Public Shared Function IsServerDownTime(ByRef sDownTimeDescription As String, ByRef dtEndTime As DateTime) As Boolean

        Try
            Dim aryDowntimes As Web.Services.SpankyWebSvc.ServerDownTime() = _
                    GetCacheData(Of Web.Services.SpankyWebSvc.ServerDownTime())(enumCacheTable.ServerDownTime)

            If Not aryDowntimes Is Nothing Then
                Dim dtNow As DateTime = DataHelpers.DateNow
                For Each downTime As ServerDownTime In aryDowntimes
                    If downTime.StartTime <= dtNow AndAlso downTime.EndTime >= dtNow Then
                        sDownTimeDescription = downTime.Description
                        dtEndTime = downTime.EndTime
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing during a cached downtime window unless ignoreServerDownTime is True. It also
    ''' returns Nothing when building the proxy throws, so callers must check for Nothing.
    ''' </summary>
    Friend Shared Function GetWebSvcInstance(Optional ByVal ignoreServerDownTime As Boolean = False) As Misario.Web.Services.SpankyWebSvc.srvSpanky

        Dim svc As Misario.Web.Services.SpankyWebSvc.srvSpanky = Nothing
        Try

            If Not ignoreServerDownTime AndAlso IsServerDownTime() Then
                Return Nothing
            End If

            ' The proxy is used only when both the host and the port are set; either one alone
            ' falls through to a direct connection. Credentials are passed only when a proxy user
            ' name exists.
            If Len(IniSettings.ProxyServer) > 0 AndAlso IniSettings.ProxyPort <> 0 Then
                If Len(IniSettings.ProxyUsername) > 0 Then
                    Dim cred As New NetworkCredential(IniSettings.ProxyUsername, IniSettings.ProxyPassword)
                    svc = WebSvcHelpers.GetSpankyWebSvc(IniSettings.WebServiceUri, IniSettings.ProxyServer, _
                        IniSettings.ProxyPort, cred)
                Else
                    svc = WebSvcHelpers.GetSpankyWebSvc(IniSettings.WebServiceUri, IniSettings.ProxyServer, _
                        IniSettings.ProxyPort)
                End If
            Else
                svc = WebSvcHelpers.GetSpankyWebSvc(IniSettings.WebServiceUri)
            End If
        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        End Try
        Return svc
    End Function


    ''' <summary>
    ''' Expands a leading %WORKING%, %SYS32% or %DESKTOP% token, matched without regard to case, to
    ''' its base folder. Any other path is made relative to LocalSystemPath. An empty input returns
    ''' an empty string.
    ''' </summary>
    Public Shared Function GetInstalledFilePath(ByVal filePath As String) As String

        Dim sBasePath As String = IniSettings.LocalSystemPath

        If Len(filePath) > 0 Then
            If filePath.ToUpper.StartsWith("%WORKING%") Then

                sBasePath = IniSettings.WorkingPath
                ' Leading separators are trimmed because Path.Combine returns its second argument
                ' unchanged when that argument is rooted. For example, "%WORKING%\cfg\a.xml"
                ' becomes WorkingPath combined with "cfg\a.xml", and not the bare "\cfg\a.xml".
                filePath = filePath.Substring("%WORKING%".Length).TrimStart("\"c, "/"c)

            ElseIf filePath.ToUpper.StartsWith("%SYS32%") Then

                sBasePath = Environment.SystemDirectory
                filePath = filePath.Substring("%SYS32%".Length).TrimStart("\"c, "/"c)

            ElseIf filePath.ToUpper.StartsWith("%DESKTOP%") Then

                sBasePath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                filePath = filePath.Substring("%DESKTOP%".Length).TrimStart("\"c, "/"c)

            End If

            Return Path.Combine(sBasePath, filePath)

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Signs with the key pair loaded from DP.DAT, so RefreshDPDatIfNeeded must already have filled
    ''' _Priv through Initialize.
    ''' </summary>
    Public Shared Function SaveSignedObjectToFile(Of T)(ByVal obj As T, ByVal sFilePath As String) As Boolean

        Return SaveSignedObjectToFile(Of T)(obj, sFilePath, _Priv)

    End Function

    Private Shared Function SaveSignedObjectToFile(Of T)(ByVal obj As T, ByVal sFilePath As String, ByVal PrivKey As PrivateKey) As Boolean

        ' When the access check fails the function falls through and returns the default, False,
        ' without touching the file.
        If IniSettings.SkipFileSecurityChecks OrElse IOHelpers.EnsureFileAccess(sFilePath, SupportMode) Then
            Try
                SyncLock _SyncObject
                    ' The object is serialized to XML and signed in memory first. FileMode.Create
                    ' then truncates any existing file, and FileShare.Read lets others read it
                    ' while the write is in progress.
                    Dim doc As XmlDocument = ClassSerialization.SerializeObjectToXmlDocument(obj)

                    Dim ds As New DigitalSignature
                    ds.Sign(PrivKey, doc)

                    Dim fsNewFile As New FileStream(sFilePath, FileMode.Create, FileAccess.Write, FileShare.Read)
                    Try
                        doc.Save(fsNewFile)
                        fsNewFile.Flush()
                    Finally
                        fsNewFile.Dispose()
                    End Try
                    fsNewFile = Nothing
                    doc = Nothing
                End SyncLock
                Return True
            Catch sec As SecurityException
                ExceptionHandler.HandleException(sec)
                Return False
            Catch ex As Exception
                ExceptionHandler.HandleException(ex)
                Return False
            End Try
        End If

    End Function

    ''' <summary>
    ''' Wraps DigitalSignature.Verify. The last exception from the verifier, or any exception thrown
    ''' here, is sent to the debug log, and every failure gives False.
    ''' </summary>
    Private Shared Function VerifyDigitalSignature(ByVal pk As PublicKey, ByVal xml As XmlDocument) As Boolean
        Dim bRet As Boolean = False
        Try
            Dim ds As New DigitalSignature
            bRet = ds.Verify(pk, xml)
            If ds.LastException IsNot Nothing Then
                DebugEvent("Globals::VerifyDigitalSignature: " & ds.LastException.ToString)
            End If
        Catch ex As Exception
            DebugEvent("Globals::VerifyDigitalSignature: " & ex.ToString)
            If SupportMode Then ExceptionHandler.HandleException(ex)
        End Try
        Return bRet
    End Function

    Public Shared Function ReSignFile(ByVal sFilePath As String) As Boolean
        Return ReSignFile(sFilePath, _Priv)
    End Function

    ''' <summary>
    ''' Works only in SupportMode; in any other mode it returns False and leaves the file untouched.
    ''' An existing file that is not valid XML is deleted, and the function returns False.
    ''' </summary>
    Public Shared Function ReSignFile(ByVal sFilePath As String, ByVal PrivKey As PrivateKey) As Boolean

        Dim bRet As Boolean = False
        Dim fsStream As FileStream = Nothing
        Try
            If SupportMode Then
                Dim doc As New XmlDocument
                fsStream = New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
                Try
                    doc.Load(fsStream)
                    fsStream.Close()
                    fsStream.Dispose()
                    fsStream = Nothing

                Catch ex As XmlException
                    fsStream.Close()
                    System.IO.File.Delete(sFilePath)
                    DebugEvent("Globals::ReSignFile( " & sFilePath & "): xml failed to load : & " & ex.ToString)
                    Return False

                End Try

                ' The old signature element is removed before signing, so the new signature covers
                ' only the data and not the stale signature.
                Dim sigs As XmlNodeList = doc.DocumentElement.GetElementsByTagName("Signature")
                If sigs.Count > 0 Then doc.DocumentElement.RemoveChild(sigs(0))

                Dim ds As New DigitalSignature
                ds.Sign(PrivKey, doc)

                ' The document is loaded fully and its read stream closed before this second
                ' stream opens in Create mode over the same path.
                fsStream = New FileStream(sFilePath, FileMode.Create, FileAccess.Write, FileShare.Read)
                doc.Save(fsStream)
                fsStream.Flush()
                fsStream.Dispose()
                fsStream = Nothing

                bRet = True
            End If
        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        Finally
            ' Closes whichever stream is still open if a step between opening and disposing
            ' throws.
            If fsStream IsNot Nothing Then
                fsStream.Close()
                fsStream.Dispose()
                fsStream = Nothing
            End If
        End Try
        Return bRet

    End Function

    Public Shared Function GetSignedObjectFromFile(Of T)(ByVal sFilePath As String) As T

        Return GetSignedObjectFromFile(Of T)(sFilePath, _Pub)

    End Function

    ''' <summary>
    ''' Returns the default of T, Nothing for reference types, whenever access is denied, the file
    ''' is missing, the signature fails or anything throws. Each of these cases is written to the
    ''' debug log.
    ''' </summary>
    Private Shared Function GetSignedObjectFromFile(Of T)(ByVal sFilePath As String, ByVal PubKey As PublicKey) As T

        Dim fs As FileStream = Nothing
        Try
            SyncLock _SyncObject

                If Not IniSettings.SkipFileSecurityChecks AndAlso Not IOHelpers.EnsureFileAccess(sFilePath, SupportMode) Then

                    DebugEvent("Globals::GetSignedObjectFromFile( " & sFilePath & "): permission to file denied.")

                ElseIf Not IOHelpers.FileExists(sFilePath, SupportMode) Then

                    DebugEvent("Globals::GetSignedObjectFromFile( " & sFilePath & "): file does not exist.")

                Else
                    Dim doc As XmlDocument = New XmlDocument
                    fs = New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
                    Try
                        ' A file that is not valid XML is deleted and Nothing is returned, so the
                        ' next save writes it fresh. The Finally block still disposes the stream.
                        doc.Load(fs)

                    Catch ex As XmlException

                        fs.Close()
                        System.IO.File.Delete(sFilePath)
                        DebugEvent("Globals::GetSignedObjectFromFile( " & sFilePath & "): xml failed to load : & " & ex.ToString)
                        Return Nothing

                    End Try

                    ' The first Signature element is removed only after verification succeeds, so
                    ' that only the object's own XML reaches the deserializer.
                    If VerifyDigitalSignature(PubKey, doc) Then
                        Dim sigs As XmlNodeList = doc.DocumentElement.GetElementsByTagName("Signature")
                        If sigs.Count > 0 Then doc.DocumentElement.RemoveChild(sigs(0))
                        Return ClassSerialization.DeserializeObjectFromXmlDocument(Of T)(doc)

                    Else
                        DebugEvent("Globals::GetSignedObjectFromFile( " & sFilePath & "): digital signature validation failed.")
                    End If

                End If
            End SyncLock
        Catch sec As System.Security.SecurityException
            DebugEvent("Globals::GetSignedObjectFromFile( " & sFilePath & "): " & sec.ToString)
            ExceptionHandler.HandleException(sec)
        Catch ex As Exception
            DebugEvent("Globals::GetSignedObjectFromFile( " & sFilePath & "): " & ex.ToString)
            ExceptionHandler.HandleException(ex)
        Finally
            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
                fs = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns the default of T when the cache was never created or the lookup throws. Callers such
    ''' as IsServerDownTime treat that default as "no data".
    ''' </summary>
    Public Shared Function GetCacheData(Of T)(ByVal itemID As enumCacheTable) As T
        GetCacheData = Nothing
        Try
            If DataCache IsNot Nothing Then
                GetCacheData = DataCache.GetCacheData(itemID, Nothing).Object
            End If
        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the key pair stored as XML in DP.DAT. If either key is missing or invalid, a new pair
    ''' is generated and both keys are written back, so the two keys always belong to the same pair.
    ''' Parse errors are dropped on purpose so that they lead to key generation.
    ''' </summary>
    Private Shared Sub GetLocalSecurityTokens(ByRef PrivKey As PrivateKey, ByRef PubKey As PublicKey)

        If IOHelpers.FileExists(_DPDat.FileName, SupportMode) Then
            Dim sPriv As String = DPDat.GetPropertyValue("UpdatesPrivateKey")
            Dim sPub As String = DPDat.GetPropertyValue("UpdatesPublicKey")

            Try
                If Len(sPriv) > 0 AndAlso XmlHelpers.IsValidXml(sPriv) Then
                    PrivKey = New PrivateKey(sPriv)
                End If

                If Len(sPub) > 0 AndAlso XmlHelpers.IsValidXml(sPub) Then
                    PubKey = New PublicKey(sPub)
                End If
            Catch ex As Exception
            End Try

            If PubKey Is Nothing OrElse PrivKey Is Nothing Then

                Dim asym As New Asymmetric
                PubKey = New PublicKey
                PrivKey = New PrivateKey

                asym.GenerateNewKeyset(PubKey, PrivKey)

                Try
                    If IOHelpers.FileExists(DPDat.FileName, SupportMode) Then
                        ' The stored data is decrypted before the properties are changed and
                        ' encrypted again afterwards, so DP.DAT is not left holding the new keys
                        ' in clear form.
                        DPDat.Decrypt()
                        DPDat.SetPropertyValue("UpdatesPublicKey", PubKey.ToString)
                        DPDat.SetPropertyValue("UpdatesPrivateKey", PrivKey.ToString)
                        DPDat.Encrypt()
                    End If
                Catch ex As Exception
                    If SupportMode Then ExceptionHandler.HandleException(ex)
                End Try

            End If
        End If

    End Sub
    ''' <summary>
    ''' Reloads DP.DAT and the keys only when the file's write time is newer than the last load, or
    ''' when bForce is set. Initialize passes True so that the first load always happens.
    ''' </summary>
    Public Shared Sub RefreshDPDatIfNeeded(Optional ByVal bForce As Boolean = False)

        Try
            ' A Static local keeps its value across calls, so it holds the write time of the last
            ' reload for the whole process.
            Static lastModified As DateTime = NullHandler.NullDate()
            If IOHelpers.FileExists(_DPDat.FileName, SupportMode) Then

                Dim fi As New FileInfo(_DPDat.FileName)

                If bForce OrElse lastModified < fi.LastWriteTime Then
                    _DPDat.Decrypt()
                    GetLocalSecurityTokens(_Priv, _Pub)
                    lastModified = fi.LastWriteTime
                End If

                fi = Nothing
            End If
        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Accepts a server certificate only when the platform found no SSL policy errors and the
    ''' lowercased subject contains one of two fixed substrings. Any exception gives the default,
    ''' False, which rejects the connection.
    ''' </summary>
    Private Shared Function ServiceCertificateValidationCallback(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean

        Try
            Dim sIssuer As String = certificate.Issuer

#If DEBUG Then
            System.Diagnostics.Debug.Print("serviceCertificateValidationCallback (" & sIssuer & ")")
#End If

            Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None AndAlso _
                (certificate.Subject.ToLower.Contains("vendor-updates.example") OrElse certificate.Subject.ToLower.Contains("partnerco"))

        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        End Try

    End Function


    Public Shared Sub Initialize()
        Try

            ' The OR keeps whatever protocols were already enabled and adds TLS 1.1 and 1.2.
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12

            _IniSettings = New INISettings()
            ' SupportMode is set from the INI file before anything else, because every later step
            ' passes it to IOHelpers and uses it to decide whether exceptions are reported.
            SupportMode = _IniSettings.DebugMode

            _DPDat = New DPDat

            If Not IOHelpers.FileExists(_DPDat.FileName, SupportMode) Then
                'copy embedded dp.dat to disk and use it
                Dim thisAssembly As System.Reflection.Assembly = GetType(Globals).Assembly
                ' A VB array bound of 1024 gives 1025 bytes. The copy loop writes only the count
                ' returned by each Read and stops at the first zero.
                Dim buff(1024) As Byte
                Dim nBytesRead As Int16 = 0

                IOHelpers.EnsureDirectoryExists(Path.GetDirectoryName(_DPDat.FileName), SupportMode)
                Using str As Stream = thisAssembly.GetManifestResourceStream("Misario.Updates.DP.DAT")
                    ' CreateNew would throw if the file appeared between the existence check above
                    ' and this line; that exception is caught by the outer handler, and
                    ' Initialized then stays False.
                    Using fs As New FileStream(_DPDat.FileName, FileMode.CreateNew, FileAccess.Write)

                        nBytesRead = str.Read(buff, 0, buff.Length)

                        Do While nBytesRead > 0
                            fs.Write(buff, 0, nBytesRead)
                            nBytesRead = str.Read(buff, 0, buff.Length)
                        Loop
                        fs.Close()

                    End Using
                    str.Close()
                End Using
            End If

            ' Must run after DP.DAT exists on disk, because it reads the file's write time and
            ' loads the signing keys from it.
            RefreshDPDatIfNeeded(True)

            ' The callback is installed process-wide, so it also decides certificate checks for
            ' every other HTTPS request the process makes.
            ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(AddressOf ServiceCertificateValidationCallback)

            Dim sCachePath As String = _IniSettings.CachePath
            If IOHelpers.EnsureDirectoryExists(sCachePath, SupportMode) Then
                _DataCache = CacheManager.GetInstance(sCachePath)
            End If
            ' Set only when every earlier step finished without an exception.
            _Initialized = True
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The cache event handlers all feed DebugEvent, so their messages appear only while DebugMode
    ''' is on.
    ''' </summary>
    Private Shared Sub _DataCache_BeginRefreshCacheItem(ByVal sender As Object, ByVal e As Misario.Utility.Data.Cache.CacheBase(Of Misario.Updates.enumCacheTable, Misario.Updates.CacheDataWrapper, Misario.Updates.CacheItem, Misario.Updates.CacheDataFetchParams).CacheOperationEventArgs) Handles _DataCache.BeginRefreshCacheItem
        DebugEvent(String.Format("BeginRefreshCacheItem: {0}", e.itemID.ToString))
    End Sub

    Private Shared Sub _DataCache_CacheDisabled(ByVal sender As Object, ByVal e As Misario.Utility.Data.Cache.CacheBase(Of Misario.Updates.enumCacheTable, Misario.Updates.CacheDataWrapper, Misario.Updates.CacheItem, Misario.Updates.CacheDataFetchParams).CacheManagerEventArgs) Handles _DataCache.CacheDisabled
        DebugEvent("CacheDisabled")
    End Sub

    Private Shared Sub _DataCache_CacheEnabled(ByVal sender As Object, ByVal e As Misario.Utility.Data.Cache.CacheBase(Of Misario.Updates.enumCacheTable, Misario.Updates.CacheDataWrapper, Misario.Updates.CacheItem, Misario.Updates.CacheDataFetchParams).CacheManagerEventArgs) Handles _DataCache.CacheEnabled
        DebugEvent("CacheEnabled")
    End Sub

    Private Shared Sub _DataCache_EndRefreshCacheItem(ByVal sender As Object, ByVal e As Misario.Utility.Data.Cache.CacheBase(Of Misario.Updates.enumCacheTable, Misario.Updates.CacheDataWrapper, Misario.Updates.CacheItem, Misario.Updates.CacheDataFetchParams).CacheOperationEventArgs) Handles _DataCache.EndRefreshCacheItem
        DebugEvent(String.Format("EndRefreshCacheItem: {0}", e.itemID.ToString))
    End Sub

    Private Shared Sub _DataCache_ItemAccessed(ByVal sender As Object, ByVal e As Misario.Utility.Data.Cache.CacheBase(Of Misario.Updates.enumCacheTable, Misario.Updates.CacheDataWrapper, Misario.Updates.CacheItem, Misario.Updates.CacheDataFetchParams).CacheOperationEventArgs) Handles _DataCache.ItemAccessed
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is attached to the ItemRefreshed event.
    ''' </summary>
    Private Shared Sub _DataCache_TableRefreshed(ByVal sender As Object, ByVal e As Misario.Utility.Data.Cache.CacheBase(Of Misario.Updates.enumCacheTable, Misario.Updates.CacheDataWrapper, Misario.Updates.CacheItem, Misario.Updates.CacheDataFetchParams).CacheOperationEventArgs) Handles _DataCache.ItemRefreshed
        DebugEvent(String.Format("ItemRefreshed: {0}", e.itemID.ToString))
    End Sub

    ''' <summary>
    ''' Clears the reference so that DebugEvent never logs to a closed form and opens a new one on
    ''' the next message.
    ''' </summary>
    Private Shared Sub _DebugLog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _DebugLog.FormClosed
        _DebugLog = Nothing
    End Sub

#End Region

End Class
