' Stand-in for the Windows certificate dialogs, X509Certificate2UI of System.Security, whose Mono
' version throws NotImplementedException: plain Windows Forms dialogs with the members that
' Zaltetro.eFirma.Core calls, in the same namespace.
Namespace Global.System.Security.Cryptography.X509Certificates

    Public Enum X509SelectionFlag
        SingleSelection = 0
        MultiSelection = 1
    End Enum

    Public NotInheritable Class X509Certificate2UI

        ''' <summary>
        ''' Lists the certificates (subject, issuer, valid until) and returns the chosen ones; an
        ''' empty collection when cancelled.
        ''' </summary>
        Public Shared Function SelectFromCollection(certificates As X509Certificate2Collection, title As String, message As String,
                selectionFlag As X509SelectionFlag, hwndParent As IntPtr) As X509Certificate2Collection
            ' A null collection fails here with a NullReferenceException, and any flag other than
            ' MultiSelection gives single selection; the Windows class throws
            ' ArgumentNullException and ArgumentException for these.
            Dim list As New ListView With {.View = View.Details, .FullRowSelect = True, .HideSelection = False, .Dock = DockStyle.Fill,
                .MultiSelect = (selectionFlag = X509SelectionFlag.MultiSelection)}
            list.Columns.Add("Emitido para", 190)
            list.Columns.Add("Emitido por", 250)
            list.Columns.Add("Válido hasta", 90)
            For Each cert As X509Certificate2 In certificates
                Dim item As New ListViewItem(New String() {cert.GetNameInfo(X509NameType.SimpleName, False),
                    cert.GetNameInfo(X509NameType.SimpleName, True), cert.NotAfter.ToString("d")})
                item.Tag = cert
                list.Items.Add(item)
            Next
            If list.Items.Count > 0 Then list.Items(0).Selected = True

            Dim chosen As New X509Certificate2Collection
            If ShowDialog(title, message, list, True, hwndParent) = DialogResult.OK Then
                For Each item As ListViewItem In list.SelectedItems
                    chosen.Add(DirectCast(item.Tag, X509Certificate2))
                Next
            End If
            Return chosen
        End Function

        Public Shared Sub DisplayCertificate(certificate As X509Certificate2)
            DisplayCertificate(certificate, IntPtr.Zero)
        End Sub

        ''' <summary>
        ''' Shows the certificate's subject, issuer, serial, validity and thumbprint.
        ''' </summary>
        Public Shared Sub DisplayCertificate(certificate As X509Certificate2, hwndParent As IntPtr)
            ' Only these five lines of text are shown. The Windows class opens the system
            ' certificate viewer, with general, details and certification path tabs.
            Dim details As New TextBox With {.Multiline = True, .ReadOnly = True, .TabStop = False, .Dock = DockStyle.Fill, .Text = String.Join(vbCrLf,
                "Emitido para: " & certificate.Subject, "Emitido por: " & certificate.Issuer, "Número de serie: " & certificate.SerialNumber,
                "Válido desde " & certificate.NotBefore.ToString("d") & " hasta " & certificate.NotAfter.ToString("d"),
                "Huella digital: " & certificate.Thumbprint)}
            ShowDialog("Certificado", "Información del certificado", details, False, hwndParent)
        End Sub

        Private Shared Function ShowDialog(title As String, message As String, content As Control, canCancel As Boolean, hwndParent As IntPtr) As DialogResult
            Using dialog As New Form With {.Text = title, .Width = 560, .Height = 300, .StartPosition = FormStartPosition.CenterScreen,
                    .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
                Dim ok As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK}
                buttons.Controls.Add(ok)
                dialog.AcceptButton = ok
                If canCancel Then
                    Dim cancel As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}
                    buttons.Controls.Add(cancel)
                    dialog.CancelButton = cancel
                End If
                dialog.Controls.Add(content)
                dialog.Controls.Add(New Label With {.Text = message, .Dock = DockStyle.Top, .Height = 28})
                dialog.Controls.Add(buttons)
                Return dialog.ShowDialog(Control.FromHandle(hwndParent))
            End Using
        End Function

    End Class

End Namespace
