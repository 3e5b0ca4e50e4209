Imports System.Security.Cryptography.Pkcs
Imports Zaltetro.eFirma.Core
Imports Zaltetro.eFirma.PKCS7

Public Class PKCS7Tests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test signs text that includes the time it
    ''' started.
    ''' </summary>
    Private ReadOnly Message As Byte() = Text.Encoding.UTF8.GetBytes("abc123" & DateTime.UtcNow.ToString())

    <Fact>
    Public Sub SignBytesCarriesTheWholeChain()
        Dim signer As New PKCS7SignatureSimple(TestStore.StoreHolder("securitydata"))

        Dim attached As New SignedCms
        ' With False, the content is carried inside the signature, which is why Decode alone
        ' recovers Message.
        attached.Decode(signer.SignBytes(Message, False))
        Assert.Equal(Message, attached.ContentInfo.Content)
        ' Two certificates: the holder and its CA.
        Assert.Equal(2, attached.Certificates.Count)

        ' A detached signature can only be decoded and checked against content supplied here, with
        ' detached set to True.
        Dim detached As New SignedCms(New ContentInfo(Message), True)
        detached.Decode(signer.SignBytes(Message, True))
        ' CheckSignature(True) verifies only the signature, without building or validating the
        ' signer's certificate chain.
        detached.CheckSignature(True)
        Assert.Equal(2, detached.Certificates.Count)
    End Sub

    <Fact>
    Public Sub SignBytesRefusesACertificateWithoutKey()
        Dim signer As New PKCS7SignatureSimple(New Certificate(TestStore.Holder("securitydata")))
        ' A Certificate made from the file alone has no private key, so SignBytes must throw
        ' exactly Exception with "clave privada" in its message.
        Assert.Contains("clave privada", Assert.Throws(Of Exception)(Function() signer.SignBytes(Message, True)).Message)
    End Sub

    <Fact>
    Public Sub ValidateChecksIntegrityAndIdentity()
        Dim signer As New PKCS7SignatureSimple(TestStore.StoreHolder("bce"))
        Dim signature = signer.SignBytes(Message, False)

        Dim good = signer.Validate(signature)
        Assert.True(good.Integrity)
        Assert.True(good.Identity)
        Assert.True(good.Validation)
        Assert.True(signer.Validate(signature, True, TestStore.Holder("bce")).Integrity)

        ' An altered signature, and one that is not a signature at all.
        signature(signature.Length - 10) = signature(signature.Length - 10) Xor CByte(255)
        ' Neither a corrupted signature nor bytes that are not CMS make Validate throw. Each
        ' returns a detail with the integrity failure and a non-empty report.
        For Each broken In {signer.Validate(signature), signer.Validate(New Byte() {1, 2, 3})}
            Assert.False(broken.Integrity)
            Assert.False(broken.Validation)
            Assert.NotEmpty(broken.DetailInformation)
        Next

        ' Only a Nothing argument throws, and it must be exactly ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Function() signer.Validate(Nothing))
    End Sub

End Class
