Imports Zaltetro.eFirma.Core

''' <summary>
''' Tests the certificate classes of Zaltetro.eFirma.Core against the files and store entries that
''' TestStore creates on first use.
''' </summary>
Public Class CoreTests

    <Fact>
    Public Sub LoadCertificateReadsTheHolderFromItsFile()
        Dim cert As New Certificate
        ' Reading TestStore.Files installs the test certificates the first time, so the file
        ' exists before LoadCertificate opens it.
        cert.LoadCertificate(Path.Combine(TestStore.Files, "securitydata-holder.crt"))

        ' The serial is checked only for its form: exactly 16 uppercase hexadecimal digits, with
        ' no separators.
        Assert.Matches("^[0-9A-F]{16}$", cert.CertSerial)
        Assert.Equal("JUAN CARLOS PEREZ LOPEZ", cert.CertName)
        Assert.Equal("juan.perez@example.com", cert.CertEMail)
        Assert.Equal("E=juan.perez@example.com, CN=JUAN CARLOS PEREZ LOPEZ, O=EMPRESA DE PRUEBA S.A., C=EC", cert.CertSubjectName)
        ' Assert.Throws matches the exact type, so assigning Nothing must raise a plain Exception,
        ' not a subclass.
        Assert.Throws(Of Exception)(Sub() cert.CertObject = Nothing)
    End Sub

    <Fact>
    Public Sub ValidateBuildsTheChainWithItsCrl()
        Dim cert As New Certificate(TestStore.Holder("bce"))
        Dim detail As ValidationDetail = Nothing

        ' detail starts as Nothing and is read after the call, so Validate must hand it back
        ' through a ByRef parameter.
        Assert.True(cert.Validate(detail))
        Assert.True(detail.Identity)
        ' Two chain elements means the holder plus one CA above it.
        Assert.Contains("chain elements = 2", detail.DetailInformation)

        ' Before the certificate was issued: not valid, with the reason kept, and the text appended.
        Assert.False(cert.Validate(DateTime.Now.AddYears(-20), detail))
        Assert.False(detail.Identity)
        Assert.Contains(detail.StatusInformation, Function(s) s.Status = X509ChainStatusFlags.NotTimeValid)
        ' Searching from one character past the first match finds a second occurrence. If the text
        ' held "chain elements = 2" only once, the substring starting after its first "c" would
        ' not contain it.
        Assert.Contains("chain elements = 2", detail.DetailInformation.Substring(detail.DetailInformation.IndexOf("chain elements = 2") + 1))
    End Sub

    <Fact>
    Public Sub ValidateRefusesAnEmptyCertificate()
        ' A Certificate that never loaded one must throw exactly ArgumentException; a subclass
        ' such as ArgumentNullException would fail the test.
        Assert.Throws(Of ArgumentException)(Function() New Certificate().Validate())
    End Sub

    <Fact>
    Public Sub CspParametersFollowThePasswordAndTheCertificate()
        Dim cert = TestStore.StoreHolder("securitydata")
        ' The cast fails the test unless the store copy's key is an RSACryptoServiceProvider. Its
        ' container info supplies the provider type and container name that CspParameters must
        ' repeat.
        Dim key = DirectCast(cert.CertObject.PrivateKey, Security.Cryptography.RSACryptoServiceProvider).CspKeyContainerInfo

        Dim plain = cert.CspParameters
        Assert.Equal(key.ProviderType, plain.ProviderType)
        Assert.Equal(key.KeyContainerName, plain.KeyContainerName)
        Assert.Null(plain.KeyPassword)

        cert.SecurePassword = "clave"
        Dim withPassword = cert.CspParameters
        ' After SecurePassword is set, CspParameters returns a different object. Its KeyPassword
        ' is a SecureString whose Length is the 5 characters of "clave".
        Assert.NotSame(plain, withPassword)
        Assert.Equal(5, withPassword.KeyPassword.Length)

        cert.CertObject = cert.CertObject
        ' Assigning the same certificate again still gives new parameters, so the setter discards
        ' the cached ones even when the value does not change.
        Assert.NotSame(withPassword, cert.CspParameters)

        ' A certificate with no private key has no key parameters, not those of the one before.
        cert.CertObject = TestStore.Holder("bce")
        Assert.ThrowsAny(Of Exception)(Function() cert.CspParameters)
    End Sub

    <Fact>
    Public Sub StoreSearchesFindTheSigningCertificates()
        Dim holders = {TestStore.Holder("securitydata"), TestStore.Holder("bce")}
        ' Both holders must be found whether or not validOnly filters, so both must be currently
        ' valid.
        For Each validOnly In {True, False}
            Dim found = Certificates.GetCertificatesForDigitalSignature(StoreName.My, StoreLocation.CurrentUser, validOnly)
            ' Assert.Contains compares with X509Certificate.Equals, which matches on issuer and
            ' serial, so the copy read from the file matches the store entry.
            Assert.All(holders, Sub(h) Assert.Contains(h, found.Cast(Of X509Certificate2)()))
        Next

        Dim bySerial = Certificates.GetCertificateBySerial(StoreName.My, StoreLocation.CurrentUser, holders(1).GetSerialNumberString())
        Assert.Equal(holders(1).Thumbprint, bySerial.CertObject.Thumbprint)
        ' The store copy carries the private key; the same certificate read from its file by
        ' Holder does not.
        Assert.True(bySerial.CertObject.HasPrivateKey)
        ' A serial that is not in the store gives Nothing rather than an exception.
        Assert.Null(Certificates.GetCertificateBySerial(StoreName.My, StoreLocation.CurrentUser, "0102030405"))
    End Sub

    <Fact>
    Public Sub CertificateDialogsReportWhatIsMissing()
        Dim files = TestStore.Files
        Dim notInStore = Assert.Throws(Of ApplicationException)(
            Sub() Certificates.ViewCertificateBySerial(Nothing, StoreName.My, StoreLocation.CurrentUser, "0102030405"))
        ' The exception must be exactly ApplicationException, and its message must name the store
        ' that was searched.
        Assert.Contains("My", notInStore.Message)

        Dim missing = Path.Combine(files, "missing.crt")
        ' Any exception type passes, as long as its message contains the full path of the missing
        ' file.
        Assert.Contains(missing, Assert.ThrowsAny(Of Exception)(Sub() Certificates.ViewCertificateByFile(missing, IntPtr.Zero)).Message)
    End Sub

    <Fact>
    Public Sub ValidationNeedsIdentityAndIntegrity()
        For Each identity In {True, False}
            For Each integrity In {True, False}
                Dim detail As New ValidationDetail With {.Identity = identity, .Integrity = integrity, .Validation = True}
                ' Validation is assigned True last in the initializer but reads back as Identity
                ' AndAlso Integrity. For example, Identity True and Integrity False gives False.
                Assert.Equal(identity AndAlso integrity, detail.Validation)
            Next
        Next
    End Sub

End Class
