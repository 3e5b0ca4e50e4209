' Creates PKCS#7/CMS signatures from a certificate's private key and checks such signatures.
' Validate works in two stages that fill one ValidationDetail: integrity (decode and signature
' check), then identity (each embedded certificate is run through Core.Certificate.Validate).
Imports Zaltetro.eFirma.Core
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

Public Class PKCS7SignatureSimple
    Inherits SignatureBase

    Private _rsa As Security.Cryptography.RSACryptoServiceProvider

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef certificate As Zaltetro.eFirma.Core.Certificate)
        MyBase.New(certificate)
    End Sub


    ''' <summary>
    ''' When detached is True, the encoded result omits msg itself, so the caller must keep the
    ''' original bytes. Silent is passed to ComputeSignature, which then fails instead of prompting
    ''' if the key needs user interaction.
    ''' </summary>
    Public Function SignBytes(ByVal msg() As Byte, ByVal detached As Boolean, Optional ByVal silent As Boolean = False) As Byte()
        Try
            If Me.Certificate.CertObject.HasPrivateKey = False Then
                Throw New Exception("El certificado no tiene clave privada asociada...")
            End If

            Dim _contentInfo As New ContentInfo(msg)
            Dim _signedCms As New SignedCms(_contentInfo, detached)
            Dim _cmsSigner As New CmsSigner(Me.Certificate.CertObject)
            ' Embedding the whole chain lets Validate find intermediate certificates in the
            ' signature's own certificate list.
            _cmsSigner.IncludeOption = Security.Cryptography.X509Certificates.X509IncludeOption.WholeChain

            _signedCms.ComputeSignature(_cmsSigner, silent)

            Return _signedCms.Encode

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' With signatureOnly True, only the cryptographic signature is checked and certificate
    ''' validity is skipped. A supplied certificate is an extra store used to find the signer.
    ''' </summary>
    Public Function Validate(ByVal signature() As Byte, Optional ByVal signatureOnly As Boolean = False, Optional ByVal certificate As X509Certificate2 = Nothing) As Core.ValidationDetail
        If signature Is Nothing Then
            Throw New ArgumentNullException("signature")
        End If

        Dim _validation As New Core.ValidationDetail
        Dim _cert As New Core.Certificate
        Dim _cms As New SignedCms

        Try
            ' Integrity starts True so that any decode or check exception clears it; the early
            ' return then skips the identity stage.
            _validation.Integrity = True
            _cms.Decode(signature)

            If certificate Is Nothing Then
                _cms.CheckSignature(signatureOnly)
            Else
                _cms.CheckSignature(New X509Certificate2Collection(certificate), signatureOnly)
            End If
        Catch ex As Exception
            _validation.Integrity = False
            _validation.DetailInformation &= ex.Message
            Return _validation
        End Try

        Try
            For Each _c As X509Certificate2 In _cms.Certificates
                ' A single Core.Certificate is reused for every embedded certificate, and all
                ' results build up in the same _validation.
                _cert.CertObject = _c
                _cert.Validate(_validation)
            Next

            Return _validation

        Catch ex As Exception
            _validation.Identity = False
            _validation.DetailInformation &= ex.Message
            Return _validation
        End Try
    End Function

End Class
