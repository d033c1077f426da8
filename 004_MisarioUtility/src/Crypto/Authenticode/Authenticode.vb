' Declares interfaces that mirror the CAPICOM COM objects used for Authenticode code signing, plus
' an Authority enum. Certificate, Certificates, SignedCode and Signer each carry a ComProgId
' attribute naming a CAPICOM ProgID, while Attribute and Attributes carry none. A SignedCode
' exposes a Signer and a TimeStamper, each holding a Certificate and an Attributes list of
' name/value pairs keyed by CAPICOM_ATTRIBUTE. The interfaces hold no state; behavior comes from
' whatever object implements them.
Imports Misario.Utility.COM

Namespace Crypto.Authenticode


    ''' <summary>
    ''' Members take default values in declaration order, so Individual is 0 and Maximum is 2.
    ''' </summary>
    Public Enum Authority
        Individual
        Commercial
        Maximum
    End Enum

    Namespace CAPICOM

        ''' <summary>
        ''' The explicit values fix each member's number, so an Attribute's Name maps to a stable
        ''' integer.
        ''' </summary>
        Public Enum CAPICOM_ATTRIBUTE
            CAPICOM_AUTHENTICATED_ATTRIBUTE_SIGNING_TIME = 0
            CAPICOM_AUTHENTICATED_ATTRIBUTE_DOCUMENT_NAME = 1
            CAPICOM_AUTHENTICATED_ATTRIBUTE_DOCUMENT_DESCRIPTION = 2
        End Enum

        Public Interface Attribute
            Property Name() As CAPICOM_ATTRIBUTE
            Property Value() As Object
        End Interface

        Public Interface Attributes
            ReadOnly Property Count() As Integer
            Default ReadOnly Property Item(ByVal Index As Integer) As Attribute
            Sub Add(ByVal pVal As Attribute)
            Sub Clear()
            Sub Remove(ByVal Index As Integer)
        End Interface

        <ComProgId("CAPICOM.Certificate")> _
        Public Interface Certificate
            ReadOnly Property IssuerName() As String
            ReadOnly Property SerialNumber() As String
            ReadOnly Property SubjectName() As String
            ReadOnly Property Thumbprint() As String
            ReadOnly Property ValidFromDate() As Date
            ReadOnly Property ValidToDate() As Date
            ReadOnly Property Version() As Integer
            Sub Display()
        End Interface

        <ComProgId("CAPICOM.Certificates")> _
        Public Interface Certificates
            Sub Clear()
        End Interface

        <ComProgId("CAPICOM.SignedCode")> _
        Public Interface SignedCode
            Property FileName() As String
            Property Description() As String
            Property DescriptionURL() As String
            ReadOnly Property Certificates() As Certificates
            ReadOnly Property Signer() As Signer
            ''' <summary>
            ''' TimeStamper is typed as Signer, so the timestamp's certificate and attributes are
            ''' read through the same interface as the signer's.
            ''' </summary>
            ReadOnly Property TimeStamper() As Signer
            Sub Sign(Optional ByVal signer As Signer = Nothing)
            Sub Timestamp(ByVal URL As String)
            Sub Verify(Optional ByVal bUIAllowed As Boolean = False)
        End Interface

        <ComProgId("CAPICOM.Signer")> _
        Public Interface Signer
            ReadOnly Property AuthenticatedAttributes() As Attributes
            Property Certificate() As Certificate
            Sub Load(ByVal FileName As String, Optional ByVal Password As String = "")
        End Interface

    End Namespace

End Namespace
