' Keeps the program's web-service data tables in memory and on disk, one cache item per
' enumCacheTable value, each stored as a signed XML file under CachePath. CacheItem serializes
' itself as expiration and next-refresh timestamps plus a Data element naming the type of the
' wrapped object. CacheDataWrapper carries that object and disposes it if it can. CacheManager,
' reached through GetInstance, refreshes an item by loading its file first and calling the web
' service when the refresh time has passed or the file cannot serve, then saves the fresh data
' with new timestamps; a file dependency per loaded item removes the item when its file changes on
' disk.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema

Imports Misario.Utility.IO
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Data.Cache

Imports Misario.Web
Imports Misario.Web.Services
Imports Misario.Web.Services.WebSvcHelpers
Imports Misario.Web.Services.SpankyWebSvc

Imports Misario.Licensing

''' <summary>
''' Holds one cached value of any type so the cache base class can be typed on a single data type;
''' each table stores a different object or array inside it.
''' </summary>
Public Class CacheDataWrapper : Implements IDisposable

    Public Property [Object]() As Object
        Get
            Return _Object
        End Get
        Set(ByVal value As Object)
            _Object = value
        End Set
    End Property
    Private _Object As Object

    Public Sub New(ByVal obj As Object)
        _Object = obj
    End Sub

#Region " IDisposable Support "
    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the wrapped object at most once, and only when it implements IDisposable; the
        ' disposing flag does not change what is done.
        If Not Me.disposedValue Then
            If Not _Object Is Nothing AndAlso TypeOf _Object Is IDisposable Then
                CType(_Object, IDisposable).Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
End Class

<System.Xml.Serialization.XmlRoot("CacheItem")> _
Public Class CacheItem : Inherits CacheItem(Of enumCacheTable, CacheDataWrapper) : Implements IXmlSerializable

    Public Property FilePath() As String = ""
    Public Property HasLoaded() As Boolean = False

    ''' <summary>
    ''' True once the current time passes NextRefreshAttempt; with the default of DateTime.MaxValue
    ''' an item never asks for a refresh until a file load or save sets the time.
    ''' </summary>
    Public Overrides ReadOnly Property NeedsRefresh() As Boolean
        Get
            Return (Misario.Utility.Data.DataHelpers.DateNow > _NextRefreshAttempt)
        End Get
    End Property

    Public Property NextRefreshAttempt() As DateTime
        Get
            Return _NextRefreshAttempt
        End Get
        Set(ByVal value As DateTime)
            _NextRefreshAttempt = value
        End Set
    End Property
    Protected _NextRefreshAttempt As DateTime = DateTime.MaxValue

    Protected _Data As CacheDataWrapper = Nothing
    Private _XML As String = ""

    Protected Overrides Function OnReadData() As CacheDataWrapper
        Return _Data
    End Function

    Protected Overrides Sub OnWriteData(ByVal data As CacheDataWrapper)
        _Data = data
    End Sub

    Protected Overridable Function GetSchema() As XmlSchema
        Return Nothing
    End Function
    Private Function GetSchemaInternal() As XmlSchema Implements IXmlSerializable.GetSchema
        Return GetSchema()
    End Function

    ''' <summary>
    ''' Expects the element written by WriteXml: Expiration and NextRefreshAttempt attributes as UTC
    ''' strings, then a Data element whose type attribute is an assembly-qualified name and whose
    ''' first child is that object serialized by XmlSerializer. A missing attribute keeps the
    ''' current value. A missing Data element, an unresolvable type or no child leaves the data
    ''' Nothing. Any exception goes to ExceptionHandler and is not rethrown, so fields read before
    ''' the failure stay set.
    ''' </summary>
    Protected Overridable Sub ReadXml(ByVal reader As XmlReader)
        Try
            Dim doc As New XmlDocument
            Dim oList As New List(Of Object)
            doc.Load(reader)

            Dim m As System.Xml.XmlNode = doc.SelectSingleNode("//CacheItem")
            If Not m Is Nothing Then
                Dim attr As XmlNode = m.Attributes.GetNamedItem("Expiration")
                If Not attr Is Nothing AndAlso Len(attr.Value) > 0 Then _Expiration = Misario.Utility.Data.DataHelpers.FromUTCTimeString(attr.Value)

                attr = m.Attributes.GetNamedItem("NextRefreshAttempt")
                If Not attr Is Nothing AndAlso Len(attr.Value) > 0 Then
                    _NextRefreshAttempt = Misario.Utility.Data.DataHelpers.FromUTCTimeString(attr.Value)
                End If

                ' Cleared first so a file without usable data never keeps a previously held
                ' object.
                _Data = Nothing
                Dim dNode As XmlNode = m.SelectSingleNode("Data")
                If Not dNode Is Nothing Then
                    attr = dNode.Attributes.GetNamedItem("type")
                    If Not attr Is Nothing AndAlso Len(attr.Value) > 0 Then
                        Dim tp As Type = Type.GetType(attr.Value)
                        If Not tp Is Nothing AndAlso dNode.ChildNodes.Count > 0 Then
                            Dim oReader As New XmlNodeReader(dNode.ChildNodes(0))
                            Dim oSer As New XmlSerializer(tp)
                            Dim obj As Object = oSer.Deserialize(oReader)
                            oReader.Close()
                            If Not IsNothing(obj) Then
                                _Data = New CacheDataWrapper(obj)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As System.Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub ReadXmlInternal(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        ReadXml(reader)
    End Sub

    ''' <summary>
    ''' Writes the same attribute and element layout that ReadXml parses, with the type attribute
    ''' placed on Data before the serialized object. When there is no data, an empty Data element is
    ''' written, which ReadXml reads back as Nothing.
    ''' </summary>
    Protected Overridable Sub WriteXml(ByVal writer As XmlWriter)
        Try
            writer.WriteAttributeString("Expiration", Misario.Utility.Data.DataHelpers.ToUTCTimeString(_Expiration))
            writer.WriteAttributeString("NextRefreshAttempt", Misario.Utility.Data.DataHelpers.ToUTCTimeString(_NextRefreshAttempt))
            writer.WriteStartElement("Data")
            If Not _Data Is Nothing AndAlso Not _Data.Object Is Nothing Then
                writer.WriteAttributeString("type", _Data.Object.GetType.AssemblyQualifiedName)
                Dim oSerializer As XmlSerializer = New XmlSerializer(_Data.Object.GetType)
                oSerializer.Serialize(writer, _Data.Object)
            End If
            writer.WriteEndElement()
        Catch ex As System.Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub WriteXmlInternal(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        WriteXml(writer)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub
End Class

Friend Class CacheManager : Inherits CacheBase(Of enumCacheTable, CacheDataWrapper, CacheItem, CacheDataFetchParams)


    Public Property CachePath() As String
        Get
            Return _CachePath
        End Get
        Set(ByVal value As String)
            If _CachePath <> value Then
                _CachePath = value
            End If
        End Set
    End Property
    Private _CachePath As String = ""

    ''' <summary>
    ''' Copies expiration, refresh time and data from the signed file into the existing item rather
    ''' than replacing it, then marks it loaded and starts watching the file. Returns True on
    ''' success; when no object comes back from the file the function falls through and returns
    ''' False, the Boolean default.
    ''' </summary>
    Protected Function LoadCacheItemFromFile(ByVal item As CacheItem) As Boolean
        Dim objItem As CacheItem = GetSignedObjectFromFile(Of CacheItem)(item.FilePath)
        If Not objItem Is Nothing Then
            item.Expiration = objItem.Expiration
            item.NextRefreshAttempt = objItem.NextRefreshAttempt
            item.Write(objItem.Read())
            item.HasLoaded = True

            ' Runs on every successful load; AddFileDependency first drops any earlier watcher for
            ' the same ID.
            AddFileDependency(item)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Stamps new times just before saving, so they count from the moment fresh data is written.
    ''' For example, with CacheMaximumLifetimeDays 7 and CacheMinimumLifetimeMinutes 60, data saved
    ''' at 09:00 gets its next refresh attempt at 10:00 and expires seven days later. Returns False
    ''' on an exception or when the file-access check fails.
    ''' </summary>
    Protected Function SaveCacheItemToFile(ByVal item As CacheItem) As Boolean
        Try

            If Globals.IniSettings.SkipFileSecurityChecks OrElse _
               IOHelpers.EnsureFileAccess(item.FilePath, Globals.SupportMode) Then


                item.Expiration = DataHelpers.DateNow.AddDays(Globals.IniSettings.CacheMaximumLifetimeDays)
                item.NextRefreshAttempt = DataHelpers.DateNow.AddMinutes(Globals.IniSettings.CacheMinimumLifetimeMinutes)
                item.HasLoaded = True

                Return SaveSignedObjectToFile(item, item.FilePath)
            End If
        Catch ex As System.Security.SecurityException
            ExceptionHandler.HandleException(ex)
            Return False
        Catch ex As System.Exception
            ExceptionHandler.HandleException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An expiration one minute in the past makes a new item start out with a past expiration.
    ''' FilePath is fixed from the ID; for example, the CustomerInfo item maps to
    ''' CustomerInfo.cache.xml under CachePath.
    ''' </summary>
    Protected Overrides Function OnCreateCacheItem(ByVal itemID As enumCacheTable) As CacheItem
        Dim item As CacheItem = MyBase.OnCreateCacheItem(itemID)

        item.Expiration = DataHelpers.DateNow.AddMinutes(-1)
        item.FilePath = System.IO.Path.Combine(_CachePath, itemID.ToString & ".cache.xml")
        Return item
    End Function

    Protected Function RefreshFromWebServices(ByVal item As CacheItem) As Boolean
        Dim theSvc As srvSpanky = Nothing

        Try
            ' Passes True for the ServerDownTime table only; how GetWebSvcInstance uses that flag
            ' is decided there.
            theSvc = GetWebSvcInstance(item.ID = enumCacheTable.ServerDownTime)
            Dim wrapper As CacheDataWrapper = Nothing
            If Not theSvc Is Nothing Then
                SetWebSvcCredentials(theSvc)

                ' Each table maps to one service call, all but ProductFiles keyed by the customer
                ' ID; an ID with no case leaves the wrapper Nothing, so nothing is saved.
                Select Case item.ID
                    Case enumCacheTable.CustomerInfo
                        Dim aCust As Customer = theSvc.GetCustomerRegistrationInfo(DPDat.CustomerID)
                        wrapper = New CacheDataWrapper(aCust)
                    Case enumCacheTable.UpdateSettings
                        Dim thedata() As CustomerUpdateSetting = theSvc.GetCustomerUpdateSettings(DPDat.CustomerID)
                        wrapper = New CacheDataWrapper(thedata)
                    Case enumCacheTable.UpdateFiles4
                        Dim thedata() As CustomerUpdateFile4 = theSvc.GetCustomerUpdateFiles2(DPDat.CustomerID)
                        wrapper = New CacheDataWrapper(thedata)
                    Case enumCacheTable.CustomerComputers
                        Dim thedata() As CustomerComputer = theSvc.GetCustomerComputers(DPDat.CustomerID)
                        wrapper = New CacheDataWrapper(thedata)
                    Case enumCacheTable.ProductFiles
                        Dim thedata() As SpankyWebSvc.ProductFile = theSvc.GetProductFiles()
                        wrapper = New CacheDataWrapper(thedata)
                    Case enumCacheTable.CustomerProductFiles
                        Dim thedata() As CustomerProductFile = theSvc.GetCustomerProductFiles(DPDat.CustomerID)
                        wrapper = New CacheDataWrapper(thedata)
                    Case enumCacheTable.ServerDownTime
                        Dim myData As ServerDownTime() = theSvc.GetFutureServerDownTime(DPDat.CustomerID)
                        wrapper = New CacheDataWrapper(myData)
                End Select
            End If

            ' Only a non-null result replaces the item's data and is saved, which also resets its
            ' expiration and refresh times; a null result keeps the old data.
            If Not wrapper Is Nothing AndAlso Not wrapper.Object Is Nothing Then
                item.Write(wrapper)
                SaveCacheItemToFile(item)
            End If
            ' True means the calls completed without an exception, even when no service instance
            ' or no data came back. An exception ends the function with False, and it is reported
            ' only in support mode.
            Return True
        Catch ex As System.Exception
            If Globals.SupportMode Then ExceptionHandler.HandleException(ex)
        Finally
            ' Closes the service on every path, including after an exception.
            If Not theSvc Is Nothing Then
                WebSvcHelpers.CloseSpankyWebSvc(theSvc)
                theSvc = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads from file once per item, then calls the web service if the refresh time has passed; if
    ''' that did not succeed, it calls the service again when the item is expired or a file load
    ''' fails. For example, a new item with no file fails to load, and NeedsRefresh is false because
    ''' the refresh time is still MaxValue. The file load in the fallback condition then fails
    ''' again, so the web service is tried. If the item is still expired afterwards,
    ''' CacheItemExpiredException is thrown and LastRefreshedItem is not updated.
    ''' </summary>
    Protected Overrides Function OnRefreshCacheItem(ByVal item As CacheItem) As Boolean
        Dim hasRefreshed As Boolean = False
        Dim hasLoaded As Boolean = False

        If Not item.HasLoaded Then
            hasLoaded = LoadCacheItemFromFile(item)
        End If

        If item.NeedsRefresh Then
            hasRefreshed = RefreshFromWebServices(item)
        End If

        If Not hasRefreshed Then
            ' When the item was already loaded on an earlier call, hasLoaded is False here, so
            ' this condition reads the file again.
            If item.IsExpired OrElse (Not hasLoaded AndAlso Not LoadCacheItemFromFile(item)) Then
                RefreshFromWebServices(item)
            End If
        End If

        If item.IsExpired Then Throw New CacheItemExpiredException(item)
        _LastRefreshedItem = item
        Return True
    End Function

    ''' <summary>
    ''' The item this thread refreshed last, for ItemRefreshed handlers: reading Item there would
    ''' start another refresh of an item whose refresh attempt failed.
    ''' </summary>
    <ThreadStatic()> Private Shared _LastRefreshedItem As CacheItem
    Friend ReadOnly Property LastRefreshedItem() As CacheItem
        Get
            Return _LastRefreshedItem
        End Get
    End Property

    Protected Overrides Function OnGetDataFromCache(ByVal ItemID As enumCacheTable, ByVal params As CacheDataFetchParams) As CacheDataWrapper
        Return Item(ItemID).Read()
    End Function

    ''' <summary>
    ''' No source exists outside the cache, so data not served from the cache comes back as Nothing.
    ''' </summary>
    Protected Overrides Function OnGetDataFromNonCache(ByVal ItemID As enumCacheTable, ByVal params As CacheDataFetchParams) As CacheDataWrapper
        Return Nothing
    End Function

    Private Shared _Instance As CacheManager

    Protected Overrides Sub OnItemAdded(ByVal itemID As enumCacheTable)
        MyBase.OnItemAdded(itemID)
    End Sub

    ''' <summary>
    ''' Drops the file watcher together with the item, so a removed item no longer reacts to file
    ''' changes.
    ''' </summary>
    Protected Overrides Sub OnItemRemoved(ByVal itemID As enumCacheTable)
        MyBase.OnItemRemoved(itemID)
        RemoveFileDependency(itemID)
    End Sub

    ''' <summary>
    ''' Holds at most one file dependency per table ID; every access to it is made under SyncLock on
    ''' the dictionary.
    ''' </summary>
    Private _CacheDependencies As New Dictionary(Of enumCacheTable, CacheItemFileDependency(Of enumCacheTable))

    Protected Sub RemoveFileDependency(ByVal itemID As enumCacheTable)
        SyncLock _CacheDependencies
            If _CacheDependencies.ContainsKey(itemID) Then
                ' The handler is detached before Dispose so the disposed dependency no longer
                ' calls Dependency_Triggered on this manager.
                With _CacheDependencies(itemID)
                    _CacheDependencies.Remove(itemID)
                    RemoveHandler .Triggered, AddressOf Dependency_Triggered
                    .Dispose()
                End With
            End If
        End SyncLock
    End Sub

    Protected Sub AddFileDependency(ByVal item As CacheItem)
        RemoveFileDependency(item.ID)

        SyncLock _CacheDependencies
            ' Watches the item's file for every kind of file-system modification.
            Dim dep As New CacheItemFileDependency(Of enumCacheTable)(item.ID, item.FilePath, enumFileDependencyEvent.FileSystemModified_All)
            AddHandler dep.Triggered, AddressOf Dependency_Triggered
            If Not _CacheDependencies.ContainsKey(item.ID) Then _CacheDependencies.Add(item.ID, dep)
        End SyncLock

    End Sub

    Protected Overrides Sub SetEnabled()
        ' Enables the cache unconditionally.
        _Enabled = True
    End Sub

    ''' <summary>
    ''' Creates the single instance on the first call; later calls return that instance and ignore
    ''' sCachePath.
    ''' </summary>
    Public Shared Function GetInstance(ByVal sCachePath As String) As CacheManager
        If _Instance Is Nothing Then
            _Instance = New CacheManager(sCachePath)
        End If
        Return _Instance
    End Function

    ''' <summary>
    ''' A change to a watched cache file removes the item, discarding its in-memory copy, and
    ''' OnItemRemoved also removes its dependency.
    ''' </summary>
    Protected Sub Dependency_Triggered(ByVal sender As Object, ByVal e As CacheItemDependency(Of enumCacheTable).CacheItemDependencyEventArgs)
        RemoveCacheItem(e.ItemID)
    End Sub

    Private Sub New(ByVal sCachePath As String)
        MyBase.New()
        _CachePath = sCachePath
    End Sub
End Class
