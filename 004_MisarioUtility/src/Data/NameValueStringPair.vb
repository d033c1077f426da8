Namespace Data
''' <summary>
''' BASE CLASS, DO NOT USE - A convenience class that stores a STRING key and a STRING type value.
''' </summary>
''' <remarks>
''' This is an abstraction of the KeyValuePair class, 
''' </remarks>
Public MustInherit Class NameValueStringPair

#Region " Internals "

    Protected _Key As String = ""
    Protected _Value As String = ""

    Public Event ValueChanged As EventHandler

    Protected Overridable Sub OnValueChanged()
        ' Handlers run synchronously on the thread that set Value.
        RaiseEvent ValueChanged(Me, New EventArgs)
    End Sub

#End Region

#Region " External "

    ''' <summary>
    ''' Returns the key, is all we store.
    ''' </summary>
    Public Overridable ReadOnly Property Key() As String
        Get
            Return _Key
        End Get
    End Property


    ''' <summary>
    ''' Allows storage of a string value.
    ''' </summary>
    Public Overridable Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            ' Explicitly set to update.
            If (_Value <> Value) Then
                ' VB string comparison treats Nothing and "" as equal. Assigning Nothing over "",
                ' or assigning the same text again, changes nothing and raises no event.
                _Value = Value
                OnValueChanged()
            End If
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Returns the Name and Value pairs as a string, to the function caller.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Commas are not escaped. Key "a,b" with value "c" and key "a" with value "b,c" both
        ' produce "a,b,c".
        Return _Key & "," & _Value
    End Function

#Region " New Name/Value Pairs "

    ''' <summary>
    ''' Allows generation of a KeyValue pair without providing a key or a value.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Allows generation of a KeyValue pair without providing a value.
    ''' </summary>
    ''' <param name="key">The unique key</param>
    Protected Sub New(ByVal key As String)
        ' Only constructors and subclasses can set the key, because Key exposes no setter.
        _Key = key
    End Sub

    ''' <summary>
    ''' Generates a NameValueStringPair by passing both required parameters.
    ''' </summary>
    ''' <param name="key">A unique key</param>
    ''' <param name="value">A string value</param>
    Protected Sub New(ByVal key As String, ByVal value As String)
        Me.New(key)
        ' The field is set directly, so the initial value never raises ValueChanged.
        _Value = value
    End Sub

#End Region

End Class
End Namespace
