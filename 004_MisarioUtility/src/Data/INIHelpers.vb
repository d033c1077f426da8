' Reads and writes settings in INI files through the Windows profile-string calls, with typed
' wrappers that turn values into text and back. A read with no directory in its file name tries a
' local file beside the calling assembly first, then the named file. If the result still equals
' the default, it tries a temporary copy of a global file that the shared constructor finds
' through key common in section Environment. Writes go to the local file when it exists, else to
' the bare file name. Whether the local file exists is checked once and cached, and only
' CreateLocalIniFile resets that cache.
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Win32

Namespace Data

Public Class INIHelpers

#Region " Init"
    Private Const DEFAULT_INI_FILENAME As String = "Misario.INI"

    ''' <summary>
    ''' Cache for LocalIniFileExists: the first check's answer is returned for every later call,
    ''' whatever file name that call passes, until CreateLocalIniFile clears _LocalIniChecked.
    ''' </summary>
    Private Shared _LocalIniChecked As Boolean = False
    Private Shared _LocalIniExists As Boolean = False
    ''' <summary>
    ''' Runs once, before any shared member is first used. Its read goes through
    ''' GetPrivateProfileStringInternal, so it also fills the local-file cache for Misario.INI and
    ''' leaves Section set to "Environment".
    ''' </summary>
    Shared Sub New()
        ' Get the Global INI file
        SetGlobalIni()
    End Sub

#End Region

#Region "Class Properties"

    ''' <summary>
    ''' Holds the last non-empty section passed to a read or write, starting as "Environment" after
    ''' initialization. Reads and writes use their own section argument, not this value.
    ''' </summary>
    Public Shared Property Section() As String
        Get
            Return _Section
        End Get
        Set(ByVal Value As String)
            _Section = Value
        End Set
    End Property

#End Region

#Region "Object Properties"

    ''' <summary>
    ''' Uses the cached existence answer, which the shared constructor has already filled for
    ''' Misario.INI, so the choice between local and Windows-folder file does not depend on
    ''' sFileName.
    ''' </summary>
    Public Shared ReadOnly Property PrimaryIniFilePath(Optional ByVal sFileName As String = "") As String
        ' if the local ini exists, return that.  If not, return the global ini.
        Get
            If LocalIniFileExists(sFileName) Then
                Return LocalIniFilePath(sFileName)
            Else
                Return WindowsIniFilePath(sFileName)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only the file-name part of sFileName is used. Returns the first candidate that exists: a
    ''' Windows folder beside the ApplicationData folder, then Microsoft\Windows inside it. The path
    ''' under the windir variable is returned without checking that it exists.
    ''' </summary>
    Public Shared ReadOnly Property WindowsIniFilePath(Optional ByVal sFileName As String = "") As String
        ' return the path for the file where actual file path is... this function should not return
        ' the local ini file
        Get
            If Len(sFileName) = 0 Then sFileName = DEFAULT_INI_FILENAME

            Dim sFile As String
            sFile = System.IO.Path.GetFileName(sFileName)

            WindowsIniFilePath = System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)), "Windows"), sFile)
            If System.IO.File.Exists(WindowsIniFilePath) Then Exit Property

            ' if not there, try the Windows folder of the roaming profile
            WindowsIniFilePath = System.IO.Path.Combine(System.IO.Path.Combine( _
                                 Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _
                                 "Microsoft" & System.IO.Path.DirectorySeparatorChar & "Windows"), sFile)
            If System.IO.File.Exists(WindowsIniFilePath) Then Exit Property

            WindowsIniFilePath = System.IO.Path.Combine(Environment.GetEnvironmentVariable("windir"), sFile)
        End Get
    End Property

    Public Shared ReadOnly Property GlobalIniFilePath() As String
        Get
        End Get
    End Property
    ''' <summary>
    ''' GetCallingAssembly names the assembly of the code that called this getter, so a call routed
    ''' through this class resolves to this class's own assembly folder.
    ''' </summary>
    Public Shared ReadOnly Property LocalIniFilePath(Optional ByVal sFileName As String = "") As String
        Get
            If Len(sFileName) = 0 Then sFileName = DEFAULT_INI_FILENAME
            sFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Reflection.Assembly.GetCallingAssembly.Location), System.IO.Path.GetFileName(sFileName))
            Return sFileName
        End Get
    End Property

    Public Shared ReadOnly Property LocalIniFileExists(Optional ByVal sFileName As String = "") As Boolean
        ' if the local.ini is checked, simply return the result, otherwise
        ' do the check and save the result
        Get
            If Not _LocalIniChecked Then
                _LocalIniExists = System.IO.File.Exists(LocalIniFilePath(sFileName))
                _LocalIniChecked = True
            End If

            Return _LocalIniExists
        End Get
    End Property

#End Region

#Region "Local Variables"

    Private Shared _Section As String = ""
    ''' <summary>
    ''' Set only by SetGlobalIni. When _GlobalINI is True, GetPrivateProfileString repeats reads
    ''' that came back equal to their default against the temporary copy at _GlobalINIPath.
    ''' </summary>
    Private Shared _GlobalINI As Boolean = False
    Private Shared _GlobalINIPath As String = ""

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The file named by key common in section Environment is copied to a temp file, and reads
    ''' use that copy. Later edits to the source are not seen, and writes never go to it.
    ''' </summary>
    Private Shared Function SetGlobalIni() As Boolean

        On Error GoTo ErrorHandler

        Dim sEnvironmentGlobalINI As String
        ' The global file's path is the value of key common in section Environment of Misario.INI,
        ' looked up in the local file first; an empty result leaves the global fallback off.
        sEnvironmentGlobalINI = GetPrivateProfileStringInternal("common", "", "Environment")

        If Len(sEnvironmentGlobalINI) > 0 Then
            If System.IO.File.Exists(sEnvironmentGlobalINI) Then
                _GlobalINIPath = System.IO.Path.GetTempFileName
                System.IO.File.Copy(sEnvironmentGlobalINI, _GlobalINIPath, True)
                _GlobalINI = System.IO.File.Exists(_GlobalINIPath)
            End If
        End If

        Return _GlobalINI

' HandleError's answer decides the flow: Retry reruns the failing line, Ignore continues after it,
' and any other answer ends the function returning False.
ErrorHandler:
        Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    Public Shared Function GetValueStr(ByVal sKey As String, Optional ByVal sSection As String = "", Optional ByVal sDefault As String = "") As String
        Return GetPrivateProfileString(sKey, "", sSection, sDefault)
    End Function
    Public Shared Function SetValue(ByVal sKey As String, ByVal value As String, Optional ByVal sSection As String = "") As Boolean
        Return SetPrivateProfileString(sKey, value, "", sSection)
    End Function

    ''' <summary>
    ''' A value that fails IsDate gives NullHandler.NullDate. The Date overload of SetValue stores
    ''' that null date as an empty string, so it reads back as the null date.
    ''' </summary>
    Public Shared Function GetValueDate(ByVal sKey As String, Optional ByVal sSection As String = "", Optional ByVal sDefault As String = "") As Date
        Dim sVal As String = GetValueStr(sKey, sSection, sDefault)
        If IsDate(sVal) Then
            Return DataHelpers.FromUTCTimeString(sVal)
        Else
            Return NullHandler.NullDate
        End If
    End Function

    Public Shared Function SetValue(ByVal sKey As String, ByVal value As Date, Optional ByVal sSection As String = "") As Boolean
        If NullHandler.IsNullDate(value) Then
            Return SetValue(sKey, "", sSection)
        Else
            Return SetValue(sKey, DataHelpers.ToUTCTimeString(value), sSection)
        End If
    End Function

    ''' <summary>
    ''' Val reads "." as the decimal separator, and CType rounds to the nearest integer with halves
    ''' going to the even one: "12.7" gives 13, "2.5" gives 2. Non-numeric text gives 0, and a
    ''' number beyond Int32 range throws OverflowException.
    ''' </summary>
    Public Shared Function GetValueInt32(ByVal sKey As String, Optional ByVal sSection As String = "", Optional ByVal sDefault As String = "") As Int32
        Dim sVal As String = GetValueStr(sKey, sSection, sDefault)
        If IsNumeric(sVal) Then
            Return CType(Val(sVal), Int32)
        Else
            Return 0
        End If
    End Function
    Public Shared Function SetValue(ByVal sKey As String, ByVal value As Int32, Optional ByVal sSection As String = "") As Boolean
        Return SetValue(sKey, Convert.ToString(value), sSection)
    End Function

    ''' <summary>
    ''' Same conversion as GetValueInt32 but to Byte, so a numeric value that rounds outside 0 to
    ''' 255, such as "300", throws OverflowException instead of returning 0.
    ''' </summary>
    Public Shared Function GetValueByte(ByVal sKey As String, Optional ByVal sSection As String = "", Optional ByVal sDefault As String = "") As Byte
        Dim sVal As String = GetValueStr(sKey, sSection, sDefault)
        If IsNumeric(sVal) Then
            Return CType(Val(sVal), Byte)
        Else
            Return 0
        End If
    End Function

    Public Shared Function SetValue(ByVal sKey As String, ByVal value As Byte, Optional ByVal sSection As String = "") As Boolean
        Return SetValue(sKey, Convert.ToString(value), sSection)
    End Function

    Public Shared Function GetValueDbl(ByVal sKey As String, Optional ByVal sSection As String = "", Optional ByVal sDefault As String = "") As Double
        Dim sVal As String = GetValueStr(sKey, sSection, sDefault)
        If IsNumeric(sVal) Then
            Return Val(sVal)
        Else
            Return 0
        End If
    End Function
    Public Shared Function SetValue(ByVal sKey As String, ByVal value As Double, Optional ByVal sSection As String = "") As Boolean
        ' Written with "." as the decimal separator, the one Val reads back in GetValueDbl.
        Return SetValue(sKey, Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture), sSection)
    End Function

    ''' <summary>
    ''' CType accepts "True" or "False" in any case, and numeric text where "0" is False and any
    ''' other number is True; other non-empty text throws InvalidCastException.
    ''' </summary>
    Public Shared Function GetValueBool(ByVal sKey As String, Optional ByVal sSection As String = "", Optional ByVal sDefault As String = "") As Boolean
        Dim sVal As String = GetValueStr(sKey, sSection, sDefault)
        If Len(sVal) > 0 Then
            Return CType(sVal, Boolean)
        Else
            Return False
        End If
    End Function
    Public Shared Function SetValue(ByVal sKey As String, ByVal value As Boolean, Optional ByVal sSection As String = "") As Boolean
        Return SetPrivateProfileString(sKey, Convert.ToString(value), "", sSection)
    End Function

    ''' <summary>
    ''' The global fallback fires whenever the result equals sDefault, including a stored value that
    ''' happens to match it; with sDefault "" every missing or empty key is retried there.
    ''' </summary>
    Public Shared Function GetPrivateProfileString(ByVal sKey As String, Optional ByVal sFileName As String = "", Optional ByVal sSection As String = "", Optional ByVal sDefault As String = "") As String

        Dim sRet As String
        sRet = GetPrivateProfileStringInternal(sKey, sFileName, sSection, sDefault)
        If sRet = sDefault AndAlso _GlobalINI Then
            sRet = GetPrivateProfileStringInternal(sKey, _GlobalINIPath, sSection, sDefault)
        End If

        Return sRet
    End Function
    ''' <summary>
    ''' Returns at most 99 characters, because the 100-space buffer also holds the terminating null,
    ''' so longer values come back cut. An empty key returns "" without reading any file.
    ''' </summary>
    Public Shared Function GetPrivateProfileStringInternal(ByVal sKey As String, Optional ByVal sFileName As String = "", Optional ByVal sSection As String = "", Optional ByVal sDefault As String = "") As String

        Dim lRet As Integer = 0
        Dim sValue As String = ""
        Dim bLocalIniExists As Boolean = False
        Dim bExplicitPath As Boolean
        ' Tested before the default name is applied: a name containing a directory separator skips
        ' the local file and is read only as given.
        bExplicitPath = InStr(sFileName, System.IO.Path.DirectorySeparatorChar) > 0

        sValue = Space$(100)

        If Len(sFileName) = 0 Then sFileName = DEFAULT_INI_FILENAME

        bLocalIniExists = LocalIniFileExists(sFileName)

        If Len(sSection) > 0 Then _Section = sSection

        If Len(sKey) > 0 Then
            ' if the local.ini exists, try it first
            If bLocalIniExists AndAlso Not bExplicitPath Then
                ' Read with an empty default, so a missing key, or one with an empty value,
                ' returns 0 and falls through to the next read.
                lRet = Unmanaged.GetPrivateProfileStringAPI(sSection & vbNullChar, sKey, "", sValue, Len(sValue), LocalIniFilePath(sFileName) & vbNullChar)
            End If

            ' if lRet is 0, that means it failed or returned nothing
            If lRet = 0 Then
                ' This read applies sDefault. Windows resolves a name without a directory in the
                ' Windows folder, not beside the application.
                lRet = Unmanaged.GetPrivateProfileStringAPI(sSection & vbNullChar, sKey, sDefault, sValue, Len(sValue), sFileName & vbNullChar)
            End If
        Else
            lRet = 0
        End If

        ' Keeps the first lRet characters, the count the call copied, and drops the unused spaces
        ' of the buffer.
        GetPrivateProfileStringInternal = Left$(sValue, lRet)

    End Function
    ''' <summary>
    ''' Writes to the local file when the cached check says it exists, else to the bare name Windows
    ''' resolves in its folder, and never to the global copy. An empty key writes nothing and
    ''' returns False.
    ''' </summary>
    Public Shared Function SetPrivateProfileString(ByVal sKey As String, ByVal sValue As String, Optional ByVal sFileName As String = "", Optional ByVal sSection As String = "") As Boolean

        On Error GoTo ErrorHandler

        Dim lRet As Integer = 0

        If Len(sFileName) = 0 Then sFileName = DEFAULT_INI_FILENAME

        If LocalIniFileExists(sFileName) Then sFileName = LocalIniFilePath(sFileName)

        If Len(sSection) > 0 Then _Section = sSection

        If Len(sKey) > 0 Then
            lRet = Unmanaged.WritePrivateProfileStringAPI(sSection & vbNullChar, sKey, sValue & vbNullChar, sFileName & vbNullChar)
        End If

        SetPrivateProfileString = (lRet <> 0)

        Exit Function
ErrorHandler:
        basErrors.iRet = basErrors.HandleError(Err)
        Select Case basErrors.iRet
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Creates an empty local file only when the cached check reports none. It then clears the
    ''' cache so the returned result comes from a fresh File.Exists check.
    ''' </summary>
    Public Shared Function CreateLocalIniFile(Optional ByVal sFileName As String = "") As Boolean
        Dim sw As System.IO.StreamWriter
        If Not LocalIniFileExists(sFileName) Then
            sw = System.IO.File.CreateText(LocalIniFilePath(sFileName))
            sw.Close()
            sw.Dispose()
            _LocalIniChecked = False
        End If

        CreateLocalIniFile = LocalIniFileExists(sFileName)
    End Function

#End Region

End Class

End Namespace
