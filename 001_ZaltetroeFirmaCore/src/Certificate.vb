' Wraps one X509Certificate2 and exposes its naming fields, the CSP parameters of its RSA private
' key, and a chain validation that reports into a ValidationDetail. Setting CertObject, directly
' or through LoadCertificate, is the entry point. It clears the cached RSA key and CspParameters,
' so both are rebuilt from the new certificate on next use. SecurePassword feeds into
' CspParameters and likewise clears that cache when changed. Validate builds an X509 chain with
' online revocation checking and appends a readable report, the status entries and the result to
' the caller's ValidationDetail.
#Region "References"

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

#End Region

Public Class Certificate

#Region "Members"

    ''' <summary>
    ''' Set only through the CertObject setter, so it is either Nothing (after the parameterless
    ''' constructor) or a certificate. The read-only properties below use it directly and throw
    ''' NullReferenceException while it is Nothing.
    ''' </summary>
    Private _CertObject As X509Certificate2
    Private _securePassword As String = ""

    ''' <summary>
    ''' Lazily filled caches. Both are reset to Nothing whenever the certificate changes, and _csp
    ''' also when the password changes.
    ''' </summary>
    Private _rsa As RSACryptoServiceProvider
    Private _csp As CspParameters

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

    Public Sub New(certObject As X509Certificate2)
        Me.CertObject = certObject
    End Sub


#End Region

#Region "Properties"

    Private ReadOnly Property RSACsp() As RSACryptoServiceProvider
        Get
            ' Read once and kept until CertObject changes. It stays Nothing while no certificate is
            ' set. The private key must be an RSACryptoServiceProvider, otherwise DirectCast throws.
            If _rsa Is Nothing And CertObject Is Nothing = False Then _rsa = DirectCast(CertObject.PrivateKey, RSACryptoServiceProvider)
            Return _rsa
        End Get
    End Property

    ''' <summary>
    ''' Built once from the private key's container info (container name, key number, provider name
    ''' and type) and then reused. A certificate with a private key is needed; without one, RSACsp
    ''' is Nothing and reading CspKeyContainerInfo throws NullReferenceException.
    ''' </summary>
    Public ReadOnly Property CspParameters() As CspParameters
        Get
            Try
                If _csp Is Nothing Then

                    _csp = New CspParameters
                    _csp.CryptoKeySecurity = New System.Security.AccessControl.CryptoKeySecurity
                    _csp.KeyContainerName = RSACsp.CspKeyContainerInfo.KeyContainerName
                    _csp.KeyNumber = CInt(RSACsp.CspKeyContainerInfo.KeyNumber)
                    _csp.ProviderName = RSACsp.CspKeyContainerInfo.ProviderName
                    _csp.ProviderType = RSACsp.CspKeyContainerInfo.ProviderType
                    ' The password is copied character by character into a SecureString. With an
                    ' empty password, KeyPassword is left unset.
                    If Me.SecurePassword <> "" Then
                        Dim clave As New System.Security.SecureString
                        Dim c As Char

                        clave.Clear()
                        For Each c In Me.SecurePassword.ToCharArray()
                            clave.AppendChar(c)
                        Next

                        _csp.KeyPassword = clave
                    End If
                End If

                Return _csp
            Catch ex As Exception
                Throw
            End Try
        End Get
    End Property

    Public ReadOnly Property ToString As String
        Get
            Return _CertObject.FriendlyName
        End Get
    End Property

    Public ReadOnly Property CertSerial() As String
        Get
            Return _CertObject.GetSerialNumberString()
        End Get
    End Property

    ''' <summary>
    ''' Any exception from GetNameInfo, including one from a missing certificate, is swallowed and
    ''' yields an empty string. The other name properties let errors propagate.
    ''' </summary>
    Public ReadOnly Property CertEMail() As String
        Get
            Dim resp As String = ""

            Try
                resp = _CertObject.GetNameInfo(X509NameType.EmailName, False)
            Catch ex As Exception
            End Try

            Return resp
        End Get
    End Property

    Public ReadOnly Property CertName() As String
        Get
            Return _CertObject.GetNameInfo(X509NameType.SimpleName, False)
        End Get
    End Property

    Public ReadOnly Property CertSubjectName() As String
        Get
            Return _CertObject.SubjectName.Name
        End Get
    End Property

    Public Property CertObject() As X509Certificate2
        Get
            Return _CertObject
        End Get
        Set(ByVal value As X509Certificate2)

            ' Nothing is rejected so the other members can use _CertObject directly. Clearing _rsa
            ' and _csp forces the key and the parameters to be read again for the new certificate.
            If value Is Nothing Then Throw New Exception("[CertObject] no puede estar Nothing")
            _CertObject = value
            _rsa = Nothing
            _csp = Nothing

        End Set
    End Property

    Public Property SecurePassword() As String
        Get
            Return _securePassword
        End Get
        Set(ByVal value As String)
            _securePassword = value
            ' Only the parameters depend on the password, so the cached RSA key is kept.
            _csp = Nothing
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub LoadCertificate(fileName As String)
        Try

            ' Read without a password by the constructor, as Mono refuses Import on a new
            ' certificate. Any read or format error propagates to the caller.
            Dim cert As New X509Certificate2(fileName)
            CertObject = cert

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Function Validate(Optional ByRef validationDet As ValidationDetail = Nothing) As Boolean
        Try

            ' Uses the local current time as the verification time.
            Return Validate(DateTime.Now, validationDet)

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function Validate(dateValidation As DateTime, Optional ByRef validationDet As ValidationDetail = Nothing) As Boolean

        If Me.CertObject Is Nothing Then Throw New ArgumentException("No hay certificado")
        ' Because the parameter is ByRef, a detail object created here is handed back to the
        ' caller.
        If validationDet Is Nothing Then validationDet = New ValidationDetail

        Dim chain As X509Chain = New X509Chain()
        Dim chainElement As X509ChainElement
        Dim strStatus As String = ""

        ' Revocation is checked online for every certificate in the chain, waiting at most 30
        ' seconds for URL retrieval. The certificate must be valid at dateValidation rather than
        ' at the current time.
        chain.ChainPolicy.RevocationMode = X509RevocationMode.Online
        chain.ChainPolicy.RevocationFlag = X509RevocationFlag.EntireChain
        chain.ChainPolicy.UrlRetrievalTimeout = New TimeSpan(0, 0, 30)
        chain.ChainPolicy.VerificationTime = dateValidation

        ' Build returns True only when the chain satisfies the policy. Failures are described in
        ' ChainStatus rather than thrown.
        Dim isValid As Boolean = chain.Build(_CertObject)

        For i As Integer = 0 To chain.ChainStatus.Length - 1

            strStatus &= "Estado " & i & ": " & chain.ChainStatus(i).Status.ToString() & " //  Motivo: " & chain.ChainStatus(i).StatusInformation & vbCrLf

            ' The array grows one slot per status: with 2 statuses it is resized to index 0, then
            ' to index 1, ending with length 2. With no statuses the loop does not run, and
            ' StatusInformation keeps whatever it held.
            ReDim Preserve validationDet.StatusInformation(i)
            validationDet.StatusInformation(i) = chain.ChainStatus(i)

        Next
        strStatus &= vbCrLf

        strStatus &= "*** Datos Generales ***" & vbCrLf
        strStatus &= "revocation flag = " & chain.ChainPolicy.RevocationFlag.ToString() & vbCrLf
        strStatus &= "revocation mode = " & chain.ChainPolicy.RevocationMode.ToString() & vbCrLf
        strStatus &= "verification flag = " & chain.ChainPolicy.VerificationFlags.ToString() & vbCrLf
        strStatus &= "verification time = " & chain.ChainPolicy.VerificationTime & vbCrLf
        strStatus &= "status lenght = " & chain.ChainStatus.Length & vbCrLf
        strStatus &= "application police count = " & chain.ChainPolicy.ApplicationPolicy.Count & vbCrLf
        strStatus &= "certificate police count = " & chain.ChainPolicy.CertificatePolicy.Count & vbCrLf
        strStatus &= vbCrLf

        strStatus &= "*** Elementos de la cadena de certificación ***" & vbCrLf
        strStatus &= "chain elements = " & chain.ChainElements.Count & vbCrLf
        strStatus &= "chain elements sincronized = " & chain.ChainElements.IsSynchronized & vbCrLf
        strStatus &= vbCrLf

        ' Each element's Verify call runs its own basic validation with the default policy,
        ' separate from the policy set above.
        For Each chainElement In chain.ChainElements

            strStatus &= "element subject = " & chainElement.Certificate.SubjectName.Name & vbCrLf
            strStatus &= "element issuer name = " & chainElement.Certificate.Issuer & vbCrLf
            strStatus &= "certificate valid until = " & chainElement.Certificate.NotAfter & vbCrLf
            strStatus &= "certificate is valid = " & chainElement.Certificate.Verify() & vbCrLf
            strStatus &= "error status lenght = " & chainElement.ChainElementStatus.Length & vbCrLf
            strStatus &= "info = " & chainElement.Information & vbCrLf
            strStatus &= "extensions elements = " & chainElement.Certificate.Extensions.Count & vbCrLf
            strStatus &= vbCrLf
        Next

        ' Appended, not replaced, so reusing one detail object across calls accumulates the
        ' reports. Identity carries the chain result, while Integrity is left as it was.
        validationDet.DetailInformation &= strStatus
        validationDet.Identity = isValid
        chain.Dispose()

        Return isValid

    End Function

#End Region

End Class
