Imports System.Xml.Serialization ' IXmlSerializable
Imports Misario.Utility
Imports Misario.Utility.IO ' Buffer
Imports Misario.Utility.Data ' NullHandler
Imports Misario.Utility.Crypto ' enumAuthenticodeFailureReason
Imports Misario.Utility.Exceptions ' ExceptionHandler
Imports System.Xml

''' <summary>
''' Caches the result of a signature check on one update file in a validator XML file, keyed by the
''' update file's name and its UTC creation and last-write times. A later Validate call reuses the
''' stored result while those still match. Otherwise it re-verifies and rewrites the validator file.
''' </summary>
Public Class DigitalSignatureValidator
    Implements IXmlSerializable

    ''' <summary>
    ''' The path comes from the constructor or from ReadXml; the two dates are set only at the end
    ''' of Validate, from the file's UTC times.
    ''' </summary>
    Private _UpdateFilePath As String = ""
    Private _UpdateFileLastModificationDate As Date = NullDate()
    Private _UpdateFileCreationDate As Date = NullDate()

    Private _LastValidationResult As Boolean = False
    Private _LastValidationDate As Date = NullDate()
    ''' <summary>
    ''' Defaults to this machine's name; ReadXml replaces it with the name stored in the file, so a
    ''' loaded instance reports the machine that wrote it.
    ''' </summary>
    Private _LastValidationComputer As String = My.Computer.Name
    Private _FailureReason As Utility.Crypto.Authenticode.enumAuthenticodeFailureReason = Utility.Crypto.Authenticode.enumAuthenticodeFailureReason.None
    Private _ElapsedSeconds As Double = 0

    ''' <summary>
    ''' Shared by every instance; ReadXml and WriteXml use it to encode and decode the two
    ''' update-file dates.
    ''' </summary>
    Private Shared _Crypto As Utility.Crypto.Symmetric

    Public ReadOnly Property ElapsedSeconds() As Double
        Get
            Return _ElapsedSeconds
        End Get
    End Property
    Public ReadOnly Property FailureReason() As Utility.Crypto.Authenticode.enumAuthenticodeFailureReason
        Get
            Return _FailureReason
        End Get
    End Property

    Public ReadOnly Property LastValidationComputer() As String
        Get
            Return _LastValidationComputer
        End Get
    End Property

    Public ReadOnly Property LastValidationResult() As Boolean
        Get
            Return _LastValidationResult
        End Get
    End Property
    Public ReadOnly Property LastValidationDate() As Date
        Get
            Return _LastValidationDate
        End Get
    End Property
    Public ReadOnly Property UpdateFileLastModificationDate() As Date
        Get
            Return _UpdateFileLastModificationDate
        End Get
    End Property
    Public ReadOnly Property UpdateFileCreationDate() As Date
        Get
            Return _UpdateFileCreationDate
        End Get
    End Property
    Public ReadOnly Property UpdateFilePath() As String
        Get
            Return _UpdateFilePath
        End Get
    End Property

    Public ReadOnly Property ValidatorFilePath() As String
        Get
            Return System.IO.Path.Combine(Globals.IniSettings.DigitalSigValidatorPath, System.IO.Path.GetFileName(_UpdateFilePath) & ".validator.xml")
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached result when a matching validator file exists; otherwise it deletes any
    ''' stale one, verifies, and saves a new one. An empty or missing path returns False and writes
    ''' nothing. On an exception the Catch falls out of the function, so the result is the Boolean
    ''' default, False.
    ''' </summary>
    Public Function Validate() As Boolean
        Try
            DebugEvent("DigitalSginatureValidator::Validate: " & _UpdateFilePath)

            If Len(_UpdateFilePath) = 0 OrElse Not System.IO.File.Exists(_UpdateFilePath) Then
                Return False
            End If

            Dim fileinfo As New System.IO.FileInfo(_UpdateFilePath)

            Dim oValidator As DigitalSignatureValidator
            If System.IO.File.Exists(ValidatorFilePath) Then
                ' A result of Nothing means the file could not be loaded; it is deleted so that
                ' this call and later ones verify afresh.
                oValidator = GetSignedObjectFromFile(Of DigitalSignatureValidator)(ValidatorFilePath)

                If oValidator Is Nothing Then
                    DebugEvent("DigitalSignatureValidator - could not load signed validator file: " & ValidatorFilePath)

                    ' A failed delete is ignored, and verification below still runs and saves to
                    ' the same path.
                    Try
                        System.IO.File.Delete(ValidatorFilePath)

                    Catch ex As Exception

                    End Try

                Else
                    ' Times are compared as text to whole seconds, so sub-second differences do
                    ' not count as a change: a write time of 10:00:05.9 matches a stored
                    ' 10:00:05.1. A stored False is returned here too, so a failed check is cached
                    ' just like a passed one.
                    If System.IO.Path.GetFileName(oValidator.UpdateFilePath) = System.IO.Path.GetFileName(_UpdateFilePath) Then
                        If fileinfo.CreationTimeUtc.ToString("yyyyMMddHHmmss") = oValidator.UpdateFileCreationDate.ToString("yyyyMMddHHmmss") Then
                            If fileinfo.LastWriteTimeUtc.ToString("yyyyMMddHHmmss") = oValidator.UpdateFileLastModificationDate.ToString("yyyyMMddHHmmss") Then
                                Return oValidator.LastValidationResult
                            End If
                        End If
                    End If

                    ' validator does not match file: delete it so we can try again
                    ' Note: log the fact that we deleted the validator: see if we get this and investigate
                    If System.IO.Path.GetFileName(oValidator.UpdateFilePath) <> System.IO.Path.GetFileName(_UpdateFilePath) Then
                        DebugEvent("DigitalSignatureValidator - UpdateFilePath mismatch: " & System.IO.Path.GetFileName(oValidator.UpdateFilePath) & " | " & System.IO.Path.GetFileName(_UpdateFilePath))
                    End If
                    If fileinfo.CreationTimeUtc.ToString("yyyyMMddHHmmss") <> oValidator.UpdateFileCreationDate.ToString("yyyyMMddHHmmss") Then
                        DebugEvent("DigitalSignatureValidator - Creation Date mismatch: " & fileinfo.CreationTimeUtc.ToString & " | " & oValidator.UpdateFileCreationDate.ToString())
                    End If
                    If fileinfo.LastWriteTimeUtc.ToString("yyyyMMddHHmmss") <> oValidator.UpdateFileLastModificationDate.ToString("yyyyMMddHHmmss") Then
                        DebugEvent("DigitalSignatureValidator - Modification Date mismatch: " & fileinfo.LastWriteTimeUtc.ToString & " | " & oValidator.UpdateFileLastModificationDate.ToString())
                    End If

                    Try
                        System.IO.File.Delete(ValidatorFilePath)

                    Catch ex As Exception

                    End Try
                End If
            End If

            ' Resets the result fields so that repeated calls on the same instance carry no
            ' failure reason or elapsed time from an earlier run.
            _LastValidationResult = False
            _FailureReason = Utility.Crypto.Authenticode.enumAuthenticodeFailureReason.None
            _ElapsedSeconds = 0
            ' With verification disabled, True is still saved with the file's times. A later call
            ' then returns that cached True even after the setting is turned back on, until the
            ' file's times change.
            If Globals.IniSettings.DisableDigitalSignatureVerification Then
                _LastValidationResult = True
                DebugEvent("Authenticode::Disabled: " & _UpdateFilePath)
            Else
                Dim oDetails As Crypto.Authenticode.VerificationDetails2 = Nothing
                ' The offline flag comes from the settings; oDetails is filled by reference and
                ' may stay Nothing.
                If Crypto.Authenticode.AuthenticodeHelpers.VerifyManaged(_UpdateFilePath, Globals.IniSettings.OfflineDigitalSignatureVerification, oDetails) Then
                    If Not (oDetails Is Nothing) Then

                        ' A pass needs more than verification succeeding: both the description and
                        ' the signer must contain one of two expected names. Any other outcome
                        ' falls through with _LastValidationResult still False.
                        If oDetails.Description.Contains("Misario") OrElse oDetails.Description.Contains("Raltatia") Then
                            If oDetails.Signer.Contains("Misario") OrElse oDetails.Signer.Contains("Raltatia") Then
                                _LastValidationResult = True
                                _ElapsedSeconds = oDetails.ElapsedSeconds
                                DebugEvent("Authenticode::OK: " & _UpdateFilePath & ", " & Format(_ElapsedSeconds, "0.00") & "s")
                                ' The jump skips the failure logging. The failure path reaches the
                                ' same label by falling through, so both outcomes are saved.
                                GoTo CreateAndSaveValidator
                            End If
                        End If
                    End If
                End If

                ' Details can exist even when verification passed but the names did not match; the
                ' reason recorded is then whatever the details carry.
                If Not oDetails Is Nothing Then
                    _ElapsedSeconds = oDetails.ElapsedSeconds
                    _FailureReason = oDetails.FailureReason
                    DebugEvent("Authenticode::Invalid[" & _FailureReason.ToString & "]: " & _UpdateFilePath & ", " & Format(_ElapsedSeconds, "0.00") & "s")
                Else
                    DebugEvent("Authenticode::Invalid: " & _UpdateFilePath)
                End If

            End If

CreateAndSaveValidator:
            ' Stamped on every fresh verification, whether it passed or failed.
            _LastValidationDate = DataHelpers.DateNow
            ' make modification date and creation date part of signature, so when we read the sig file elsewhere, we can check whether the update file is changed
            _UpdateFileCreationDate = fileinfo.CreationTimeUtc()
            _UpdateFileLastModificationDate = fileinfo.LastWriteTimeUtc()
            ' Saved only after both dates are set, so the file holds the times that the next call
            ' compares against.
            SaveSignedObjectToFile(Of DigitalSignatureValidator)(Me, ValidatorFilePath)

            Return _LastValidationResult

        Catch ex As Exception
            DebugEvent("DigitalSignatureValidator::Validate|Exception: " & ex.ToString)
            ExceptionHandler.HandleException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Leaves every field at its default so that ReadXml can fill them; an instance with no path
    ''' gets False from Validate.
    ''' </summary>
    Friend Sub New()
    End Sub

    Sub New(ByVal sUpdateFilePath As String)
        _UpdateFilePath = sUpdateFilePath
    End Sub

    ''' <summary>
    ''' Builds the shared TripleDES instance once per process. Exceptions are handled so that type
    ''' initialization does not fail; if construction fails, _Crypto stays Nothing and ReadXml and
    ''' WriteXml fall into their own Catch blocks.
    ''' </summary>
    Shared Sub New()
        Try
            ' Create an instance of Symmetric crypto algorithm. 
            _Crypto = New Symmetric(enumSymmetricProvider.TripleDES, False)

            ' Set the IV 
            Dim iv As New Buffer
            ' Sixteen fixed bytes appended in order. Writing and reading must use the same IV, so
            ' changing these bytes stops older validator files from decoding to the same dates.
            iv.AppendBytes(&H13)
            iv.AppendBytes(&H11)
            iv.AppendBytes(&H9C)
            iv.AppendBytes(&H71)
            iv.AppendBytes(&H2D)
            iv.AppendBytes(&HF)
            iv.AppendBytes(&HD8)
            iv.AppendBytes(&H6)
            iv.AppendBytes(&H12)
            iv.AppendBytes(&H37)
            iv.AppendBytes(&H9)
            iv.AppendBytes(&HA)
            iv.AppendBytes(&HCE)
            iv.AppendBytes(&HB)
            iv.AppendBytes(&HC)
            iv.AppendBytes(&H40)
            _Crypto.IntializationVector = iv

            ' Set the encryption key (placeholder values)
            Dim keyBuffer As New Buffer
            ' Sixteen fixed bytes that form the key; as with the IV, any change breaks decoding of
            ' dates in files written before it.
            keyBuffer.AppendBytes(&H1)
            keyBuffer.AppendBytes(&H2)
            keyBuffer.AppendBytes(&H3)
            keyBuffer.AppendBytes(&H4)
            keyBuffer.AppendBytes(&H5)
            keyBuffer.AppendBytes(&H6)
            keyBuffer.AppendBytes(&H7)
            keyBuffer.AppendBytes(&H8)
            keyBuffer.AppendBytes(&H9)
            keyBuffer.AppendBytes(&HA)
            keyBuffer.AppendBytes(&HB)
            keyBuffer.AppendBytes(&HC)
            keyBuffer.AppendBytes(&HD)
            keyBuffer.AppendBytes(&HE)
            keyBuffer.AppendBytes(&HF)
            keyBuffer.AppendBytes(&H10)
            _Crypto.Key = keyBuffer

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)

        End Try
    End Sub

    Public Function GetSchema() As Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        ' No schema is supplied; the attribute layout is defined only by ReadXml and WriteXml.
        Return Nothing

    End Function

    ''' <summary>
    ''' Loads the reader's content into an XmlDocument and takes the first DigitalSignatureValidator
    ''' element at any depth. Each attribute is applied only when it is present and non-empty;
    ''' otherwise the field keeps its default.
    ''' </summary>
    Protected Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        Try

            Dim oDoc As New XmlDocument
            Dim arResults As New List(Of Object)
            oDoc.Load(reader)

            Dim oRoot As XmlNode = oDoc.SelectSingleNode("//DigitalSignatureValidator")
            If Not oRoot Is Nothing Then
                Dim oItem As XmlNode

                oItem = oRoot.Attributes.GetNamedItem("LastValidationDate")
                If Not oItem Is Nothing AndAlso Len(oItem.Value) > 0 Then
                    _LastValidationDate = DataHelpers.FromUTCTimeString(oItem.Value)
                End If

                oItem = oRoot.Attributes.GetNamedItem("LastValidationResult")
                If Not oItem Is Nothing AndAlso Len(oItem.Value) > 0 Then
                    ' WriteXml stores the Boolean as integer text. VB's string-to-Boolean
                    ' conversion turns "-1" into True and "0" into False.
                    _LastValidationResult = CType(oItem.Value, Boolean)
                End If

                oItem = oRoot.Attributes.GetNamedItem("FailureReason")
                If Not oItem Is Nothing AndAlso Len(oItem.Value) > 0 Then
                    ' Val reads the leading number, so "3" becomes enum value 3, and text that is
                    ' not numeric gives 0.
                    _FailureReason = CType(Val(oItem.Value), Utility.Crypto.Authenticode.enumAuthenticodeFailureReason)
                End If

                oItem = oRoot.Attributes.GetNamedItem("ElapsedSeconds")
                If Not oItem Is Nothing AndAlso Len(oItem.Value) > 0 Then
                    ' Val always treats a period as the decimal point, which matches the
                    ' invariant-culture text that WriteXml writes; "1.25" reads back as 1.25.
                    _ElapsedSeconds = Val(oItem.Value)
                End If

                oItem = oRoot.Attributes.GetNamedItem("LastValidationComputer")
                If Not oItem Is Nothing AndAlso Len(oItem.Value) > 0 Then
                    _LastValidationComputer = oItem.Value
                End If

                oItem = oRoot.Attributes.GetNamedItem("UpdateFilePath")
                If Not oItem Is Nothing AndAlso Len(oItem.Value) > 0 Then
                    _UpdateFilePath = oItem.Value
                End If

                oItem = oRoot.Attributes.GetNamedItem("UpdateFileLastModificationDate")
                If Not oItem Is Nothing AndAlso Len(oItem.Value) > 0 Then
                    ' The value is Base64 of the encrypted UTC time string, and this reverses
                    ' WriteXml's steps. If decryption throws here, the creation date below is
                    ' never read.
                    _UpdateFileLastModificationDate = DataHelpers.FromUTCTimeString(_Crypto.Decrypt(Buffer.FromBase64(oItem.Value)).ToString)
                End If

                oItem = oRoot.Attributes.GetNamedItem("UpdateFileCreationDate")
                If Not oItem Is Nothing AndAlso Len(oItem.Value) > 0 Then
                    _UpdateFileCreationDate = DataHelpers.FromUTCTimeString(_Crypto.Decrypt(Buffer.FromBase64(oItem.Value)).ToString)
                End If


            End If


            Return

        Catch ex As Exception
            ' Errors are logged and swallowed, so the object keeps whichever fields were read
            ' before the failure.
            DebugEvent("DigitalSignatureValidator::ReadXml: " & ex.ToString)
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only attributes; the enclosing element comes from the caller's serializer.
    ''' FailureReasonDescription is for people reading the file, and ReadXml ignores it.
    ''' </summary>
    Protected Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        Try
            writer.WriteAttributeString("LastValidationDate", DataHelpers.ToUTCTimeString(_LastValidationDate))
            ' A VB True converts to the integer -1, so it is written as "-1" and False as "0".
            writer.WriteAttributeString("LastValidationResult", CType(_LastValidationResult, Integer).ToString)
            writer.WriteAttributeString("FailureReason", CType(_FailureReason, Integer).ToString)
            writer.WriteAttributeString("FailureReasonDescription", _FailureReason.ToString)
            ' Invariant culture keeps the decimal point as a period, for example "1.5" rather than
            ' "1,5", which Val in ReadXml depends on.
            writer.WriteAttributeString("ElapsedSeconds", _ElapsedSeconds.ToString(System.Globalization.CultureInfo.InvariantCulture))
            writer.WriteAttributeString("LastValidationComputer", _LastValidationComputer)
            writer.WriteAttributeString("UpdateFilePath", _UpdateFilePath)

            Dim oBuffer As Buffer
            ' Both file dates are encrypted and then Base64-encoded, and ReadXml must decode them
            ' in the reverse order with the same shared key and IV.
            oBuffer = Buffer.FromString(DataHelpers.ToUTCTimeString(_UpdateFileLastModificationDate))
            oBuffer = _Crypto.Encrypt(oBuffer)
            writer.WriteAttributeString("UpdateFileLastModificationDate", oBuffer.ToBase64())

            oBuffer = Buffer.FromString(DataHelpers.ToUTCTimeString(_UpdateFileCreationDate))
            oBuffer = _Crypto.Encrypt(oBuffer)
            writer.WriteAttributeString("UpdateFileCreationDate", oBuffer.ToBase64())

        Catch ex As Exception
            DebugEvent("DigitalSignatureValidator::ReadXml: " & ex.ToString)
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
End Class
