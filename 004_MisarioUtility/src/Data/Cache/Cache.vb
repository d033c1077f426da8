' Defines a disposable cache entry that holds one payload of type D behind two hooks, OnReadData
' and OnWriteData, and keeps read, write and expiry records around them. Read and Write are the
' public entry points. Read updates the read counters before it returns the payload. Write
' disposes whatever the hook currently returns before it stores the new value, so the entry owns
' its data. Dispose and HasData use the same read hook. DataFetchParams is an empty parameter type
' with an Empty factory.
Imports System.Timers


Namespace Data.Cache

    Public MustInherit Class CacheItem(Of T As Structure, D As {IDisposable})
        Implements IDisposable


#Region " Class Attributes "

        Protected _Disposed As Boolean = False
        Protected _ID As T
        Protected _TotalReads As Integer = 0
        Protected _LastWrite As Date = Date.MinValue
        Protected _FirstRead As Date = Date.MinValue
        Protected _LastRead As Date = Date.MinValue
        ''' <summary>
        ''' Because the default is Date.MaxValue, a new entry never reports IsExpired until
        ''' Expiration is set or Expire is called.
        ''' </summary>
        Protected _Expiration As Date = Date.MaxValue

#End Region


#Region " IDisposable Support "

        Public Overridable Sub Dispose() Implements IDisposable.Dispose

            ' Repeat calls return here, so this method disposes the payload at most once.
            If _Disposed Then Exit Sub

            ' The payload is fetched through OnReadData, so the derived storage decides what gets
            ' disposed; Nothing is skipped.
            Dim obj As D = OnReadData()
            If Not IsNothing(obj) Then obj.Dispose()

            _Disposed = True
            GC.SuppressFinalize(Me)

        End Sub

#End Region


#Region " MustOverride "

        Public MustOverride ReadOnly Property NeedsRefresh() As Boolean
        Protected MustOverride Function OnReadData() As D
        Protected MustOverride Sub OnWriteData(ByVal data As D)

#End Region


#Region " Properties "

        Public ReadOnly Property ID() As T
            Get
                Return _ID
            End Get
        End Property

        Public Property Expiration() As Date
            Get
                Return _Expiration
            End Get
            Set(ByVal value As Date)
                _Expiration = value
            End Set
        End Property

        Public ReadOnly Property IsExpired() As Boolean
            Get
                Return DataHelpers.DateNow() > _Expiration
            End Get
        End Property

        Public Property TotalReads() As Integer
            Get
                Return _TotalReads
            End Get
            Set(ByVal value As Integer)
                _TotalReads = value
            End Set
        End Property

        Public Property LastWrite() As Date
            Get
                Return _LastWrite
            End Get
            Set(ByVal value As Date)
                _LastWrite = value
            End Set
        End Property

        Public Property FirstRead() As Date
            Get
                Return _FirstRead
            End Get
            Set(ByVal value As Date)
                _FirstRead = value
            End Set
        End Property

        Public Property LastRead() As Date
            Get
                Return _LastRead
            End Get
            Set(ByVal value As Date)
                _LastRead = value
            End Set
        End Property

        Public Overridable ReadOnly Property HasData() As Boolean
            Get
                ' This returns False after Dispose even if the hook still returns an object, and
                ' False when the hook returns Nothing.
                Dim obj As D = OnReadData()
                Return ((Not _Disposed) AndAlso (Not obj Is Nothing))
            End Get
        End Property

        Public ReadOnly Property Disposed() As Boolean
            Get
                Return _Disposed
            End Get
        End Property

#End Region


#Region " Functions "

        Public Sub Expire()
            ' Setting the stamp one minute in the past makes IsExpired true at once, without
            ' waiting for the clock to move past the current time.
            _Expiration = DataHelpers.DateNow().AddMinutes(-1)
        End Sub

        Friend Sub SetID(ByVal id As T)
            _ID = id
        End Sub

        Public Function Read() As D
            _LastRead = DataHelpers.DateNow()
            ' FirstRead is stamped only while NullHandler.IsNullDate accepts its current value,
            ' which starts at Date.MinValue.
            If NullHandler.IsNullDate(_FirstRead) Then _FirstRead = _LastRead
            ' The counter stops at Integer.MaxValue instead of overflowing.
            If _TotalReads < Integer.MaxValue Then _TotalReads += 1
            Return OnReadData()
        End Function

        Public Sub Write(ByVal data As D)
            ' The old payload is disposed before the new one is stored, so an object read earlier
            ' must not be used after a Write.
            Dim obj As D = OnReadData()
            If Not obj Is Nothing Then obj.Dispose()
            OnWriteData(data)
            _LastWrite = DataHelpers.DateNow()
        End Sub

        Public Sub ClearData()
            ' Writing Nothing disposes the current payload and leaves the hooks empty, so HasData
            ' then returns False; LastWrite is still stamped.
            Write(Nothing)
        End Sub

#End Region


        '============================================================================================================
        'Constructors
        '============================================================================================================
        Protected Friend Sub New()

        End Sub

    End Class


    Public Class DataFetchParams

        '============================================================================================================
        'Constructors
        '============================================================================================================
        Public Sub New()

        End Sub


        '============================================================================================================
        'Shared Functions
        '============================================================================================================
        Public Shared Function Empty() As DataFetchParams
            ' Each call returns a new instance, so a caller can change it without affecting anyone
            ' else.
            Return New DataFetchParams()
        End Function

    End Class

End Namespace
