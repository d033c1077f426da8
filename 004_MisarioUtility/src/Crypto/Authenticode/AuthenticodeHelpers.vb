Imports System.IO
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

Namespace Crypto.Authenticode

    ''' <summary>
    ''' What an Authenticode check found out about a file.
    ''' </summary>
    Public Class VerificationDetails2
        ''' <summary>
        ''' The program name the signer gave (SpcSpOpusInfo), "" when none.
        ''' </summary>
        Public Property Description As String = ""
        ''' <summary>
        ''' The signing certificate's subject.
        ''' </summary>
        Public Property Signer As String = ""
        Public Property ElapsedSeconds As Double = 0
        Public Property FailureReason As enumAuthenticodeFailureReason = enumAuthenticodeFailureReason.None
    End Class

    Public Class AuthenticodeHelpers

        Private Const OID_SPC_INDIRECT_DATA As String = "1.3.6.1.4.1.311.2.1.4"
        Private Const OID_SPC_SP_OPUS_INFO As String = "1.3.6.1.4.1.311.2.1.12"
        Private Const OID_MESSAGE_DIGEST As String = "1.2.840.113549.1.9.4"

        ''' <summary>
        ''' A managed Authenticode check of a PE file: its certificate table holds a PKCS#7
        ''' SignedData over an SpcIndirectDataContent whose digest must equal the file's
        ''' Authenticode hash, the signer's signature must verify and its certificate must chain
        ''' to a trusted root (bOffline: no revocation check). True when all hold; details tells
        ''' the signer, the description and, on failure, the reason.
        ''' </summary>
        Public Shared Function VerifyManaged(ByVal sFilePath As String, ByVal bOffline As Boolean, ByRef details As VerificationDetails2) As Boolean
            details = New VerificationDetails2
            Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
            Try
                details.FailureReason = Verify(File.ReadAllBytes(sFilePath), bOffline, details)
            Catch ex As Exception
                details.FailureReason = enumAuthenticodeFailureReason.SignatureMissing
            End Try
            details.ElapsedSeconds = watch.Elapsed.TotalSeconds
            Return details.FailureReason = enumAuthenticodeFailureReason.None
        End Function

        Private Shared Function Verify(ByVal pe As Byte(), ByVal bOffline As Boolean, ByVal details As VerificationDetails2) As enumAuthenticodeFailureReason
            ' PE headers: the checksum and the security directory entry are left out of the hash.
            Dim peOffset As Integer = BitConverter.ToInt32(pe, &H3C)
            If BitConverter.ToUInt32(pe, peOffset) <> &H4550UI Then Return enumAuthenticodeFailureReason.SignatureMissing
            Dim optOffset As Integer = peOffset + 24
            Dim checksumOffset As Integer = optOffset + 64
            Dim secDirOffset As Integer = optOffset + If(BitConverter.ToUInt16(pe, optOffset) = &H20B, 112, 96) + 4 * 8
            Dim certOffset As Integer = BitConverter.ToInt32(pe, secDirOffset)
            Dim certSize As Integer = BitConverter.ToInt32(pe, secDirOffset + 4)
            If certOffset <= 0 OrElse certSize < 8 OrElse certOffset + certSize > pe.Length Then Return enumAuthenticodeFailureReason.SignatureMissing

            ' WIN_CERTIFICATE: length, revision, type 2 (PKCS#7 SignedData), then the DER.
            Dim winCertLength As Integer = BitConverter.ToInt32(pe, certOffset)
            If BitConverter.ToUInt16(pe, certOffset + 6) <> 2 OrElse winCertLength > certSize Then Return enumAuthenticodeFailureReason.SignatureMissing
            Dim der(winCertLength - 9) As Byte
            Array.Copy(pe, certOffset + 8, der, 0, der.Length)
            Dim contentInfo As New ASN1(der)
            Dim cms As New SignedCms()
            cms.Decode(Encode(contentInfo))
            If cms.ContentInfo.ContentType.Value <> OID_SPC_INDIRECT_DATA OrElse cms.SignerInfos.Count <> 1 Then Return enumAuthenticodeFailureReason.SignatureMissing
            Dim signer As SignerInfo = cms.SignerInfos(0)
            If signer.Certificate Is Nothing Then Return enumAuthenticodeFailureReason.SigningCertificateMissing
            details.Signer = signer.Certificate.Subject

            ' SpcIndirectDataContent ::= SEQUENCE { data, DigestInfo ::= SEQUENCE { algorithm, digest } }
            Dim indirect As New ASN1(cms.ContentInfo.Content)
            Dim digestInfo As ASN1 = indirect.Nodes(1)
            Dim hash As HashAlgorithm = CreateHash(ReadOid(digestInfo.Nodes(0).Nodes(0)))
            Dim signerHash As HashAlgorithm = CreateHash(signer.DigestAlgorithm.Value)
            If hash Is Nothing OrElse signerHash Is Nothing Then Return enumAuthenticodeFailureReason.UnrecognizedHashAlgorithm

            ' The signature covers the content's value octets (without its SEQUENCE header) through
            ' the messageDigest attribute, and the attributes through the signer's signature.
            Dim messageDigest As Byte() = Nothing
            For Each attr As CryptographicAttributeObject In signer.SignedAttributes
                If attr.Oid.Value = OID_MESSAGE_DIGEST Then messageDigest = New ASN1(attr.Values(0).RawData).Value
                If attr.Oid.Value = OID_SPC_SP_OPUS_INFO Then details.Description = ReadProgramName(New ASN1(attr.Values(0).RawData))
            Next
            If Not SameBytes(signerHash.ComputeHash(indirect.Value), messageDigest) Then Return enumAuthenticodeFailureReason.HashMismatch
            If Not VerifySignerSignature(contentInfo, signer.Certificate, signer.DigestAlgorithm.Value) Then Return enumAuthenticodeFailureReason.HashMismatch

            ' The file's Authenticode hash: everything up to the certificate table except the
            ' checksum and the security directory entry, then anything after the table.
            hash.TransformBlock(pe, 0, checksumOffset, Nothing, 0)
            hash.TransformBlock(pe, checksumOffset + 4, secDirOffset - checksumOffset - 4, Nothing, 0)
            hash.TransformBlock(pe, secDirOffset + 8, certOffset - secDirOffset - 8, Nothing, 0)
            hash.TransformFinalBlock(pe, certOffset + certSize, pe.Length - certOffset - certSize)
            If Not SameBytes(hash.Hash, digestInfo.Nodes(1).Value) Then Return enumAuthenticodeFailureReason.HashMismatch

            Return CheckChain(signer.Certificate, cms.Certificates, bOffline)
        End Function

        ''' <summary>
        ''' The signer's encrypted digest against the DER of its authenticated attributes, which are
        ''' signed as a SET (tag 0x31) in place of their [0] tag.
        ''' </summary>
        Private Shared Function VerifySignerSignature(ByVal contentInfo As ASN1, ByVal cert As X509Certificate2, ByVal sDigestOid As String) As Boolean
            Dim signedData As ASN1 = contentInfo.Nodes(1).Nodes(0)
            Dim signerInfo As ASN1 = signedData.Nodes(signedData.Nodes.Count - 1).Nodes(0)
            Dim attrs As ASN1 = signerInfo.Nodes.Find(Function(n) n.Tag = &HA0)
            If attrs Is Nothing Then Return False
            Dim encryptedDigest As ASN1 = signerInfo.Nodes(signerInfo.Nodes.IndexOf(attrs) + 2)
            Dim deformatter As New RSAPKCS1SignatureDeformatter(cert.PublicKey.Key)
            deformatter.SetHashAlgorithm(New Oid(sDigestOid).FriendlyName)
            Return deformatter.VerifySignature(CreateHash(sDigestOid).ComputeHash(Encode(&H31, attrs.Value)), encryptedDigest.Value)
        End Function

        ''' <summary>
        ''' The signer's certificate must chain to a trusted root and be in its validity period.
        ''' </summary>
        Private Shared Function CheckChain(ByVal cert As X509Certificate2, ByVal extra As X509Certificate2Collection, ByVal bOffline As Boolean) As enumAuthenticodeFailureReason
            Dim chain As New X509Chain()
            chain.ChainPolicy.ExtraStore.AddRange(extra)
            chain.ChainPolicy.RevocationMode = If(bOffline, X509RevocationMode.NoCheck, X509RevocationMode.Online)
            chain.ChainPolicy.VerificationFlags = X509VerificationFlags.IgnoreCertificateAuthorityRevocationUnknown Or X509VerificationFlags.IgnoreEndRevocationUnknown
            If chain.Build(cert) Then Return enumAuthenticodeFailureReason.None
            For Each status As X509ChainStatus In chain.ChainStatus
                Select Case status.Status
                    Case X509ChainStatusFlags.NotTimeValid
                        Return enumAuthenticodeFailureReason.SigningCertificateExpired
                    Case X509ChainStatusFlags.PartialChain
                        Return enumAuthenticodeFailureReason.SigningCertificateRootMissing
                End Select
            Next
            Return enumAuthenticodeFailureReason.SigningCertificateRootNotTrusted
        End Function

        ''' <summary>
        ''' SpcSpOpusInfo ::= SEQUENCE { programName [0] EXPLICIT SpcString OPTIONAL, ... } with
        ''' SpcString a [0] BMPString or a [1] IA5String.
        ''' </summary>
        Private Shared Function ReadProgramName(ByVal opusInfo As ASN1) As String
            Dim name As ASN1 = opusInfo.Nodes.Find(Function(n) n.Tag = &HA0)
            If name Is Nothing OrElse name.Nodes.Count = 0 Then Return ""
            Dim s As ASN1 = name.Nodes(0)
            Return If(s.Tag = &H80, Text.Encoding.BigEndianUnicode.GetString(s.Value), Text.Encoding.ASCII.GetString(s.Value))
        End Function

        Private Shared Function CreateHash(ByVal sOid As String) As HashAlgorithm
            Select Case sOid
                Case "1.3.14.3.2.26" : Return SHA1.Create()
                Case "2.16.840.1.101.3.4.2.1" : Return SHA256.Create()
                Case "2.16.840.1.101.3.4.2.2" : Return SHA384.Create()
                Case "2.16.840.1.101.3.4.2.3" : Return SHA512.Create()
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' The dotted form of a DER object identifier.
        ''' </summary>
        Private Shared Function ReadOid(ByVal oid As ASN1) As String
            Dim parts As New List(Of String) From {CStr(oid.Value(0) \ 40), CStr(oid.Value(0) Mod 40)}
            Dim n As Long = 0
            For i As Integer = 1 To oid.Value.Length - 1
                n = (n << 7) Or (oid.Value(i) And &H7F)
                If (oid.Value(i) And &H80) = 0 Then parts.Add(CStr(n)) : n = 0
            Next
            Return String.Join(".", parts)
        End Function

        Private Shared Function Encode(ByVal node As ASN1) As Byte()
            Return Encode(node.Tag, node.Value)
        End Function

        Private Shared Function Encode(ByVal tag As Byte, ByVal value As Byte()) As Byte()
            Dim result As New List(Of Byte) From {tag}
            If value.Length < &H80 Then
                result.Add(CByte(value.Length))
            Else
                Dim len As Byte() = BitConverter.GetBytes(value.Length).Reverse().SkipWhile(Function(b) b = 0).ToArray()
                result.Add(CByte(&H80 Or len.Length))
                result.AddRange(len)
            End If
            result.AddRange(value)
            Return result.ToArray()
        End Function

        Private Shared Function SameBytes(ByVal a As Byte(), ByVal b As Byte()) As Boolean
            Return a IsNot Nothing AndAlso b IsNot Nothing AndAlso a.SequenceEqual(b)
        End Function

    End Class

End Namespace
