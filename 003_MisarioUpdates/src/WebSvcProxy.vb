Imports System.IO
Imports Misario.Web.Services
Imports Misario.Web.Services.SpankyWebSvc
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions

''' <summary>
''' Each method opens its own service instance, sets credentials and closes it in Finally. Each
''' returns True only if the remote call returns without an exception. WebSvcCall invokes these
''' methods by name, so renaming one or changing its parameters stops saved calls from
''' replaying.
''' </summary>
Public Class WebSvcProxy

    ''' <summary>
    ''' The class holds no fields, so every method keeps its state in locals and one instance can
    ''' serve any number of calls in turn.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sends one computer's constraint data in a single remote call. The three arrays, and the
    ''' nested arrays inside keys and values, go to the service unchanged; their lengths are not
    ''' compared here, so any mismatch is left for the service to reject.
    ''' </summary>
    Public Function SetCustomerComputerConstraints(
        ByVal ComputerName As String,
        ByVal constraints() As String,
        ByVal keys()() As String,
        ByVal values()() As String
    ) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        ' A Boolean starts as False, so the result stays False both when no service instance is
        ' obtained and when any step below throws.
        Dim bResult As Boolean
        Try
            ' When this returns Nothing, the remote call is skipped without any exception and the
            ' method returns False. A caller cannot tell that case apart from a failed call.
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                ' Credentials are set on the new instance before the call, because nothing from an
                ' earlier method's instance carries over.
                Call SetWebSvcCredentials(proxy)
                proxy.SetCustomerComputerConstraints(ComputerName, constraints, keys, values)
                ' This is reached only after the remote call returns, so an exception from the
                ' service skips it and the result stays False.
                bResult = True
            End If
        Catch ex As Exception
            ' Failures are reported only in support mode. Otherwise the False result alone
            ' tells WebSvcQueue to save the call for retry.
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' A licence file written less recently than the refresh interval is reused without
    ''' contacting the service, unless bForceRefresh is set.
    ''' </summary>
    Public Function GetLicense(bForceRefresh As Boolean) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            ' The same path serves as the cache checked here and as the target that downloaded
            ' bytes overwrite below.
            Dim sLicenseFileName As String = Globals.IniSettings.LicenseFilePath
            ' Because the array starts empty, the length check below is False when no service
            ' instance is obtained, and nothing is written.
            Dim bytes() As Byte = {}
            ' A missing file or a set bForceRefresh skips the age check, so in those cases the
            ' service is always asked.
            If File.Exists(sLicenseFileName) AndAlso Not bForceRefresh Then
                ' A last-write time in the future gives a negative difference, which is below any
                ' positive interval, so that file is reused. With an interval of 0, a difference
                ' of 0 is not below 0, so the service is called.
                Dim dtFileLastWrite As DateTime = File.GetLastWriteTime(sLicenseFileName)
                ' With an interval of 60 and a file written 45 minutes ago, 45 < 60, so the
                ' method returns True at once.
                If DateDiff(DateInterval.Minute, dtFileLastWrite, DataHelpers.DateNow) < Globals.IniSettings.LicenseRefreshIntervalMinutes Then
                    Return True
                End If
            End If
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                ' The request uses the customer ID from DPDat and the licensing provider's
                ' version, not parameters.
                bytes = proxy.GetLicense2(DPDat.CustomerID, Licensing.Provider.Version)
            End If
            ' If no service instance was obtained, or the service returned no bytes, the
            ' existing licence file is left unchanged.
            If Not bytes Is Nothing AndAlso bytes.Length > 0 Then
                ' FileMode.Create replaces any existing licence file. FileShare.Read lets
                ' other readers open it during the write.
                Dim stream As New FileStream(sLicenseFileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                ' The whole array is written from offset 0 in one call.
                stream.Write(bytes, 0, bytes.Length)
                ' Flush pushes any buffered bytes into the file before the handle is closed.
                stream.Flush()
                stream.Close()
                stream.Dispose()
            End If
            ' True here only means nothing threw; it does not confirm that a new licence was
            ' downloaded.
            bResult = True
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            ' The early Return True from the age check also runs this Finally. On that path proxy
            ' is still Nothing, so no instance is opened or closed.
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' The result object is passed to the service as is; nothing in it is read or changed here.
    ''' </summary>
    Public Function AddCustomerRemoteTaskResult(result As SpankyWebSvc.CustomerRemoteTaskResult) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                proxy.AddCustomerRemoteTaskResult(result)
                bResult = True
            End If
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' Records a download of one remote task. Here the customer ID comes from the caller, unlike in
    ''' GetLicense and SetCustomerSQLServerVersion, which read DPDat.CustomerID.
    ''' </summary>
    Public Function AddRemoteTaskDownload(CustomerID As String, RemoteTaskID As String) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                proxy.AddRemoteTaskDownload(CustomerID, RemoteTaskID)
                bResult = True
            End If
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' Has the same shape as AddRemoteTaskDownload, but for a product update. A False return means
    ''' the record did not reach the service.
    ''' </summary>
    Public Function AddProductUpdateDownload(CustomerID As String, ProductUpdateID As String) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                proxy.AddProductUpdateDownload(CustomerID, ProductUpdateID)
                bResult = True
            End If
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' DateInstalled is not converted here, so it is sent with whatever time zone and Kind the
    ''' caller's value has.
    ''' </summary>
    Public Function AddProductUpdateInstallation(CustomerID As String, ProductUpdateID As String, ComputerName As String, DateInstalled As DateTime) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                proxy.AddProductUpdateInstallation(CustomerID, ProductUpdateID, ComputerName, DateInstalled)
                bResult = True
            End If
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' Marks one message as delivered for the given customer. DusMessageID is forwarded untouched.
    ''' </summary>
    Public Function SetMessageDeliveredForCustomer(CustomerID As String, DusMessageID As String) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                proxy.SetMessageDeliveredForCustomer(CustomerID, DusMessageID)
                bResult = True
            End If
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    Public Function SetCustomerComputer(computer As SpankyWebSvc.CustomerComputer) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                proxy.SetCustomerComputer(computer)
                ' The cache entry is expired and reloaded at once so later reads see the
                ' change. Because this runs inside Try, a failed reload returns False even
                ' after the server accepted the update.
                If Not DataCache Is Nothing Then
                    DataCache(enumCacheTable.CustomerComputers).Expire()
                    ' The returned array is discarded. The call is made only so that the expired
                    ' entry is filled again before this method returns.
                    GetCacheData(Of CustomerComputer())(enumCacheTable.CustomerComputers)
                End If
                bResult = True
            End If
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    Public Function SetCustomerSQLServerVersion(sSQLServerVersion As String, iDatabaseSizeMB As Int32) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                ' Customer ID and database server come from local settings, not from
                ' parameters.
                proxy.SetCustomerSQLServerVersion(DPDat.CustomerID, Globals.IniSettings.DolDBServer, sSQLServerVersion, iDatabaseSizeMB)
                ' Uses the same expire-then-reload step as SetCustomerComputer, here on the
                ' customer entry. A failure in it likewise turns an update the server accepted
                ' into a False return.
                If Not DataCache Is Nothing Then
                    DataCache(enumCacheTable.CustomerInfo).Expire()
                    ' Read with the type argument Customer rather than an array type, unlike the
                    ' other two reloads.
                    GetCacheData(Of Customer)(enumCacheTable.CustomerInfo)
                End If
                bResult = True
            End If
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' Sends the whole files array in one call, then refreshes the product-files cache entry the
    ''' same way as the other setters.
    ''' </summary>
    Public Function SetCustomerProductFiles(files() As CustomerProductFile) As Boolean
        Dim proxy As SpankyWebSvc.srvSpanky = Nothing
        Dim bResult As Boolean
        Try
            proxy = GetWebSvcInstance(False)
            If Not proxy Is Nothing Then
                Call SetWebSvcCredentials(proxy)
                proxy.SetCustomerProductFiles(files)
                ' When DataCache is Nothing the refresh is skipped, and the method still returns
                ' True once the service call has returned.
                If Not DataCache Is Nothing Then
                    DataCache(enumCacheTable.CustomerProductFiles).Expire()
                    GetCacheData(Of CustomerProductFile())(enumCacheTable.CustomerProductFiles)
                End If
                bResult = True
            End If
        Catch ex As Exception
            If SupportMode Then Call ExceptionHandler.HandleException(ex)
        Finally
            If Not proxy Is Nothing Then
                Call WebSvcHelpers.CloseSpankyWebSvc(proxy)
                proxy = Nothing
            End If
        End Try
        Return bResult
    End Function

End Class
