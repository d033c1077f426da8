' Lists the public instance properties of INISettings with their current values from
' Globals.IniSettings, sorted by name. Properties marked HideFromUser are skipped, and a Yes/No
' column shows whether CanOverride is set. The list is rebuilt on each Loaded event, and
' LoadControl re-posts itself to the UI thread when it is called from another thread.
Imports System.Reflection
Imports Misario.Updates.INISettings
Imports Misario.Utility.Exceptions
Imports Misario.Updates.Settings
Imports Misario.Windows.Forms

Public Class ctlINISettings

  ''' <summary>
  ''' Re-entry guard, so a LoadControl call while a rebuild is in progress returns without doing
  ''' anything.
  ''' </summary>
  Private _IsLoading As Boolean = False
  Public Delegate Sub LoadControlDelegate()
  Private Sub SetupControl()
    AddHandler Globals.IniSettings.Loaded, AddressOf IniSettings_Loaded
  End Sub

  Public Sub LoadControl()
    Dim settingsType As Type
    Dim props As PropertyInfo()

    Try
      If _IsLoading Then Exit Sub
      ' The control needs a handle before InvokeRequired and BeginInvoke can be used to marshal
      ' the call.
      If Not Me.IsHandleCreated Then Me.CreateHandle()


      If lvSettings.InvokeRequired Then
        Dim callBack As New LoadControlDelegate(AddressOf LoadControl)
        Me.lvSettings.BeginInvoke(callBack)
        Exit Sub
      End If

      _IsLoading = True

      lvSettings.BeginUpdate()
      Try
        lvSettings.Items.Clear()

        'get a handle of the INISettings
        settingsType = GetType(INISettings)

        'pull their properties
        props = settingsType.GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty)

        'sort the properties
        Array.Sort(props, New IniSettingsSorter)

        'go through each property
        For Each prop As PropertyInfo In props
          If prop.GetCustomAttributes(GetType(INISettings.HideFromUserAttribute), False).Length <= 0 Then
            Dim newItem As New ListViewItem(prop.Name)

            ' Reads the property late-bound from the shared settings instance and shows its
            ' ToString text.
            newItem.SubItems.Add(settingsType.InvokeMember(prop.Name, BindingFlags.GetProperty, Nothing, Globals.IniSettings, Nothing).ToString)
            If prop.GetCustomAttributes(GetType(INISettings.CanOverrideAttribute), False).Length > 0 Then
              newItem.SubItems.Add("Yes")
            Else
              newItem.SubItems.Add("No")
            End If


            lvSettings.Items.Add(newItem)
          End If
        Next

        FormsHelpers.AutosizeListViewColumns(lvSettings)
      Finally
        ' Finally ensures that EndUpdate matches BeginUpdate even if filling the list throws.
        lvSettings.EndUpdate()
      End Try
      _IsLoading = False
    Catch ex As Exception
      ExceptionHandler.HandleException(ex)
      
    End Try
    ' Also clears the guard after a caught exception, so later loads are not blocked.
    _IsLoading = False
  End Sub

  Private Sub IniSettings_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
    LoadControl()
  End Sub

  Private Class IniSettingsSorter
    Inherits Generic.Comparer(Of PropertyInfo)

    Public Overrides Function Compare(ByVal x As System.Reflection.PropertyInfo, ByVal y As System.Reflection.PropertyInfo) As Integer
      ' Names are compared with the culture-sensitive String.CompareTo, so the order is
      ' alphabetical by property name.
      Return x.Name.CompareTo(y.Name)
    End Function
  End Class

  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    SetupControl()
  End Sub

End Class
