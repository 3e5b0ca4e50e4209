' Shared helpers that look up certificates in a Windows certificate store and can show them with
' the standard certificate dialogs. Every store lookup follows the same order: open the store with
' the given flags, filter its certificates with Find, close the store, then wrap the chosen
' X509Certificate2 in a Certificate. Lookups filter either by the digital signature key usage or
' by serial number. The validOnly flag is passed to Find, so when it is True only certificates
' that pass validation are returned.
#Region "References"

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Windows.Forms
#End Region

Public Class Certificates

#Region "Methods"

    Public Shared Function GetCertificatesForDigitalSignature(storeName As StoreName, storeLocation As StoreLocation,
            Optional validOnly As Boolean = True, Optional flags As OpenFlags = OpenFlags.MaxAllowed) As X509Certificate2Collection

        Try

            Dim store As New X509Store(storeName, storeLocation)
            store.Open(flags)

            ' Finds certificates whose key usage includes digital signature; the result may be
            ' empty.
            Dim resp As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindByKeyUsage, X509KeyUsageFlags.DigitalSignature, validOnly)
            store.Close()

            Return resp
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Shared Function GetCertificateBySerial(storeName As StoreName, storeLocation As StoreLocation, certificateSerial As String,
                Optional validOnly As Boolean = True, Optional flags As OpenFlags = OpenFlags.MaxAllowed) As Certificate
        Try
            Dim store As New X509Store(storeName, storeLocation)
            Dim resp As Certificate = Nothing
            store.Open(flags)
            ' Only the first match is used. When none match, Nothing is returned instead of an
            ' error.
            Dim coll As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, certificateSerial, validOnly)
            store.Close()
            If coll.Count > 0 Then
                resp = New Certificate
                resp.CertObject = coll(0)
            End If

            Return resp
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Shared Sub ViewCertificateBySerial(parentForm As Form, storeName As StoreName, storeLocation As StoreLocation, certificateSerial As String,
            Optional validOnly As Boolean = True, Optional flags As OpenFlags = OpenFlags.MaxAllowed)

        Try

            Dim store As New X509Store(storeName, storeLocation)
            Dim resp As Certificate = Nothing
            store.Open(flags)

            Dim coll As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, certificateSerial, validOnly)
            store.Close()

            If coll.Count > 0 Then
                resp = New Certificate
                resp.CertObject = coll(0)
                X509Certificate2UI.DisplayCertificate(resp.CertObject, parentForm.Handle)
            End If

            ' Unlike GetCertificateBySerial, a missing serial is reported by throwing, and nothing
            ' is displayed.
            If resp Is Nothing Then
                Throw New ApplicationException("No se encontro el certificado en: " & storeName.ToString)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Function SelectCertificateForDigitalSignatureUI(parentFormHandle As Object, storeName As StoreName, storeLocation As StoreLocation,
        Optional validOnly As Boolean = True, Optional flags As OpenFlags = OpenFlags.MaxAllowed) As Certificate

        Try

            Dim store As New X509Store(storeName, storeLocation)
            Dim resp As Certificate = Nothing
            store.Open(flags)

            Dim coll As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindByKeyUsage, X509KeyUsageFlags.DigitalSignature, validOnly)
            store.Close()
            ' SingleSelection limits the dialog to one choice. When the user cancels or selects
            ' nothing, the returned collection is empty and the function returns Nothing.
            Dim newColl As X509Certificate2Collection = X509Certificate2UI.SelectFromCollection(coll,
                        "Zaltetro - eFirma (Certificados)", "Seleccione un certificado..",
                        X509SelectionFlag.SingleSelection,
                        parentFormHandle)

            If newColl.Count > 0 Then
                resp = New Certificate
                resp.CertObject = newColl(0)
            End If

            Return resp
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Shared Sub ViewCertificateByFile(fileName As String, parentForm As Object)
        Try

            ' Checked first so that a missing file gives a message naming the path. Loading then
            ' goes through LoadCertificate, which reads the file without a password.
            If IO.File.Exists(fileName) = False Then Throw New Exception("No existe archivo de certificado.. " & fileName)

            Dim cert As New Certificate

            cert.LoadCertificate(fileName)
            X509Certificate2UI.DisplayCertificate(cert.CertObject, parentForm)

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
