Imports Zaltetro.eFirma.Core
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports Zaltetro.eFirma.PKCS7

Public Class eFirma
#Region "Objetos"
    ''' <summary>
    ''' Certificate picked in ReadCertificateButton_Click; it stays set only when the portal accepts
    ''' its identification, because every failure path there runs CleanControls, which resets it to
    ''' Nothing. SignDataButton_Click needs it to be set.
    ''' </summary>
    Dim tCert As Certificate
    ''' <summary>
    ''' Host part of the launch URI. It is sent to the portal as the session to authorize, and it is
    ''' part of the text that gets signed.
    ''' </summary>
    Dim SessionId As String
    ''' <summary>
    ''' Identification sent to the portal. It comes from a certificate extension, or from the
    ''' UserTest setting when that setting is non-empty.
    ''' </summary>
    Dim Identificacion As String
    Dim version As String
    ''' <summary>
    ''' Set to True only when the constructor finishes without an error. eFirma_Load closes the form
    ''' when it is False.
    ''' </summary>
    Private Authorize As Boolean = False

#End Region

#Region "Constantes"

    Const prefix As String = "elrorex://"
    Const paramCounter As Integer = 3
    Const logon As Boolean = True

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Seconds left before the form closes itself. It starts at the p1 value and counts down to 0
    ''' in timer_firma_Tick.
    ''' </summary>
    Private time_parameter As Integer
    ''' <summary>
    ''' Service address from p2. It replaces the endpoint address of every SOAP client this form
    ''' creates.
    ''' </summary>
    Private ws_parameter As String
    ''' <summary>
    ''' Starting value of the countdown. The progress bar's position is computed from it.
    ''' </summary>
    Private _time_pb As Integer

#End Region

    Public Sub New()


        ' El código siguiente es necesario para el Diseñador de Windows Forms
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Try
            Dim arguments As System.Collections.ObjectModel.ReadOnlyCollection(Of String) _
            = My.Application.CommandLineArgs
            ' The first command-line argument must be a URI that begins with the prefix. Otherwise
            ' the catch below shows the message and leaves Authorize False.
            If ((arguments.Count = 0) OrElse Not (arguments.Item(0).StartsWith(eFirma.prefix))) Then Throw New Exception("Error al cargar el usuario")

            Dim uri = New Uri(arguments.Item(0))
            SessionId = uri.Host
            Dim parameters = System.Web.HttpUtility.ParseQueryString(uri.Query)

            ' The query must have exactly three keys, in the order p1, p2, v. Keys in any other
            ' order throw "Parametro desconocido".
            If (parameters.HasKeys And parameters.Keys.Count = eFirma.paramCounter) Then
                'Seteamos parametro de tiempo
                If (parameters.GetKey(0) = "p1") Then
                    ' The text is converted to Integer here. If it is not numeric, the conversion
                    ' throws and the catch below handles it. Zero or a negative value is rejected
                    ' on the next line.
                    time_parameter = parameters.Get(0)
                    If (Not time_parameter > 0) Then
                        Throw New Exception("Ocurrió un error al cargar los parametros.")
                    End If
                Else
                    Throw New Exception("Parametro desconocido.")
                End If
                'Seteamos parametro del webservice
                If (parameters.GetKey(1) = "p2") Then
                    ws_parameter = parameters.Get(1)
                    'Solo un servicio en el host del endpoint configurado (app.config)
                    If (String.IsNullOrEmpty(ws_parameter)) OrElse New Uri(ws_parameter).Host <> New efToken.tokenoperationsSoapClient().Endpoint.Address.Uri.Host Then
                        Throw New Exception("Ocurrió un error al cargar los parametros.")
                    End If
                Else
                    Throw New Exception("Parametro desconocido.")
                End If
                'Seteamos parametro de verión de la aplicación
                If (parameters.GetKey(2) = "v") Then
                    version = parameters.Get(2)
                    If String.IsNullOrEmpty(version) Then
                        Throw New Exception("Ocurrio un error al recuperar la versión.")
                    End If
                    Dim currentVersion As String = String.Format("{0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
                    If version <> currentVersion Then
                        Throw New Exception("La versión de la aplicación se encuentra desactualizada." & vbCrLf & "Por favor descargue una versión actualizada en el portal de Facturación en Línea.")

                    Else
                        VersionLabel.Text = String.Format("Versión: {0}", currentVersion)
                    End If
                Else
                    Throw New Exception("Parametro desconocido.")
                End If
            Else
                Throw New Exception("Ocurrio un error al recuperar los parametros.")
            End If

            ' For example, with p1=30 the bar runs from 1 to 30 starting at 1. The label shows "30
            ' seg." and the timer ticks once per second.
            _time_pb = time_parameter
            pb_tiempo.Minimum = 1
            pb_tiempo.Maximum = time_parameter
            pb_tiempo.Value = 1
            pb_tiempo.Step = 1
            lb_time.Visible = True
            lb_time.Text = time_parameter.ToString + " seg."
            timer_firma.Enabled = True
            timer_firma.Interval = 1000 '1 seg
            timer_firma.Start()
            Authorize = True
        Catch ex As Exception
            ' This message appears before the form is shown. The form then closes itself in
            ' eFirma_Load.
            MessageBox.Show("Error al cargar la aplicación: " & vbCrLf & ex.Message)
            Authorize = False
        End Try
    End Sub
    ''' <summary>
    ''' Returns the form to its state before any certificate was selected. It is called before each
    ''' selection and after any failure, so no partial data is left on screen.
    ''' </summary>
    Private Sub CleanControls()
        Identificacion = ""
        IDText.Text = ""
        SUBJECTText.Text = ""
        NombreLabel.Text = "Certificado de "
        VigenciaLabel.Text = "Validez: "
        CiaLabel.Text = "Compañia: "
        tCert = Nothing
        LoadingLabel.Text = ""
    End Sub

    Private Sub ReadCertificateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadCertificateButton.Click
        'loading...- wait
        LoadingLabel.Text = "Validando credenciales del certificado. Espere por favor..."
        Try
            CleanControls()
            ' Clearing first means a cancelled selection returns here with the controls already
            ' empty, including the waiting text.
            tCert = Certificates.SelectCertificateForDigitalSignatureUI(Me.Handle, StoreName.My, StoreLocation.CurrentUser, True, OpenFlags.MaxAllowed)
            If tCert Is Nothing Then Return 'sin data

            If Not tCert.CertObject.HasPrivateKey Then
                MessageBox.Show("No tiene clave privada para firmar!")
                CleanControls()
                Return
            End If

            Dim CertIssuer As String = tCert.CertObject.Issuer
            Dim tId As String = String.Empty
            ' The identification comes from an issuer-specific extension, chosen by matching text
            ' in the issuer name. If both names match, the second match wins. If neither matches,
            ' tId stays empty and the check below throws, unless UserTest is set.
            If (CertIssuer.Contains("SECURITY DATA")) Then tId = Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37746.3.1"))
            If (CertIssuer.Contains("BANCO CENTRAL DEL ECUADOR")) Then tId = Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37947.3.1"))

            Identificacion = tId
            'Verificamos
            If My.Settings.UserTest <> String.Empty Then
                Identificacion = My.Settings.UserTest
            End If
            If (Identificacion = String.Empty) Then
                Throw New System.ApplicationException("No tiene una identificación válida asociada.")
            End If
            'Indicamos al webservice que nosarrogamos la session
            Dim result = New Zaltetro.FacturaEnLinea.CertificateTool.efToken.ResponseUser
            Try
                Dim customer = New Zaltetro.FacturaEnLinea.CertificateTool.efToken.tokenoperationsSoapClient
                customer.Endpoint.Address = New EndpointAddress(ws_parameter)
                ' The portal must accept this identification before any certificate data is shown
                ' and before signing is possible.
                result = customer.ValidateUserToken(Identificacion)
                customer.Close()

            Catch ex As Exception
                ' Flattens the whole inner-exception chain, one message per line. For example, an
                ' outer "A" wrapping "B" gives "A" and "B" on two lines.
                Dim errorDetails = ex.Message
                Dim ex2 As Exception = ex.InnerException
                While ex2 IsNot Nothing
                    errorDetails = errorDetails & vbCrLf & ex2.Message
                    ex2 = ex2.InnerException
                End While

                Throw New System.ApplicationException(String.Format("Ocurrió un error de conexión con el portal de Facturación en Línea.{0}{0}Más detalles:{0}{1}", vbCrLf, errorDetails), ex)
            End Try
            'check 
            If Not result.Processed Then
                Dim errorDetails = ""
                For Each item In result.MessageException
                    errorDetails = errorDetails & item & vbCrLf
                Next
                Throw New System.ApplicationException(errorDetails)
            End If


            IDText.Text = "SERIAL: " + Me.tCert.CertSerial
            SUBJECTText.Text = tCert.CertSubjectName
            Dim tTipoID As String = String.Empty
            Dim tCIa As String = String.Empty
            Dim tNombre As String = String.Empty

            ' Same two issuer checks as above. Each missing extension yields an empty string, so
            ' missing name parts leave extra spaces in tNombre.
            If (CertIssuer.Contains("SECURITY DATA")) Then
                tTipoID = Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37746.3.11")) 'TIPO C )I R
                tCIa = Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37746.3.10")) 'compania
                tNombre = Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37746.3.2")) 'nombre de pila
                tNombre = tNombre + " " + Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37746.3.3")) 'apellido1
                tNombre = tNombre + " " + Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37746.3.4")) 'apellido2
            End If

            If (CertIssuer.Contains("BANCO CENTRAL DEL ECUADOR")) Then
                tTipoID = Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37947.3.11")) 'TIPO C )I R
                tCIa = Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37947.3.10")) 'compania
                tNombre = Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37947.3.2")) 'nombre de pila
                tNombre = tNombre + " " + Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37947.3.3")) 'apellido1
                tNombre = tNombre + " " + Me.GetRawData(tCert.CertObject.Extensions.Item("1.3.6.1.4.1.37947.3.4")) 'apellido2
            End If
            NombreLabel.Text = "Certificado de " + tNombre.ToUpper
            CiaLabel.Text = "Compañia: " + tCIa
            ' Both dates use the short date format of the current culture.
            VigenciaLabel.Text = "Validez: " + tCert.CertObject.NotBefore.ToString("d") + " - " + tCert.CertObject.NotAfter.ToString("d")
            LoadingLabel.Text = String.Empty
        Catch ex As Exception
            MessageBox.Show("Error al validar el certificado: " & vbCrLf & ex.Message)
            CleanControls()
        End Try


    End Sub
    ''' <summary>
    ''' Returns the extension's raw bytes as text, decoded with the system default code page, after
    ''' skipping the first two bytes. For a missing extension, which the collection indexer returns
    ''' as Nothing, it returns an empty string.
    ''' </summary>
    Private Function GetRawData(ByVal certExt As System.Security.Cryptography.X509Certificates.X509Extension) As String

        Try
            Dim data As String = ""
            If certExt IsNot Nothing Then
                data = System.Text.Encoding.Default.GetString(certExt.RawData, 2, certExt.RawData.Length - 2)
            End If
            Return data
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Proves that the holder of the certificate's private key owns this session. It signs
    ''' session-dependent bytes and sends them to the portal. The form closes whether authorization
    ''' succeeds or fails.
    ''' </summary>
    Private Sub SignDataButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignDataButton.Click
        'loading...- wait
        LoadingLabel.Text = "Procesando, espere por favor..."
        Try
            If tCert Is Nothing Then
                MessageBox.Show("Seleccione un certificado!")
                Return
            End If
            If Not tCert.CertObject.HasPrivateKey Then
                MessageBox.Show("No tiene clave privada para firmar!")
                Return
            End If
            'need a long Session ID
            Dim targetString As String = SessionId & DateTime.UtcNow.ToString()
            Dim byteString As Byte() = System.Text.Encoding.UTF8.GetBytes(targetString)

            Dim signer = New PKCS7SignatureSimple(tCert)
            Dim ResultAsBytes As Byte() = signer.SignBytes(byteString, True, False)
            'get the signature of SessionID for processing Login
            If ResultAsBytes Is Nothing Then Throw New System.ApplicationException("No se puedo realizar el proceso.")
            'Comprobamos autorizacion de sesion
            Dim autorizeResult = New Zaltetro.FacturaEnLinea.CertificateTool.efToken.ResponseBase
            Try
                Dim autorizeService = New Zaltetro.FacturaEnLinea.CertificateTool.efToken.tokenoperationsSoapClient
                autorizeService.Endpoint.Address = New EndpointAddress(ws_parameter)
                ' The portal receives the session id, the identification that ValidateUserToken
                ' approved, and the PKCS#7 signature bytes.
                autorizeResult = autorizeService.AutorizeTokenSession(SessionId, Identificacion, ResultAsBytes)
                autorizeService.Close()

            Catch ex As Exception
                Dim errorDetails = ex.Message
                Dim ex2 As Exception = ex.InnerException
                While ex2 IsNot Nothing
                    errorDetails = errorDetails & vbCrLf & ex2.Message
                    ex2 = ex2.InnerException
                End While

                Throw New System.ApplicationException(String.Format("Ocurrió un error de conexión con el portal de Facturación en Línea.{0}{0}Más detalles:{0}{1}", vbCrLf, errorDetails), ex)
            End Try

            'checks the autorizacion session result
            If Not autorizeResult.Processed Then
                Dim errorDetails = ""
                For Each item In autorizeResult.MessageException
                    errorDetails = errorDetails & item & vbCrLf
                Next
                Throw New System.ApplicationException(errorDetails)
            End If
            MessageBox.Show("Se valido correctamente el ingreso por Token")
            Me.Close()

        Catch ex As Exception
            MessageBox.Show("Error al autorizar: " & vbCrLf & ex.Message)
            Me.Close()
        End Try

        ' Runs after both Close calls above, since Close does not leave the method. The two early
        ' returns skip it and leave the waiting text on screen.
        LoadingLabel.Text = String.Empty


    End Sub
    ''' <summary>
    ''' The constructor cannot stop the form from being shown, so a failed start is handled here on
    ''' Load.
    ''' </summary>
    Private Sub eFirma_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Authorize Then
            Me.Close()

        End If
    End Sub

    ''' <summary>
    ''' Runs once per second. When time_parameter reaches 0 the form closes, whether or not a
    ''' signature was made. For example, with p1=30 the first tick leaves 29 and sets the bar to
    ''' 30-29=1, and the thirtieth tick sets it to 30 and closes the form. Any exception inside the
    ''' tick is ignored.
    ''' </summary>
    Private Sub timer_firma_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer_firma.Tick
        Try
            If (time_parameter > 0) Then
                time_parameter = time_parameter - 1
                pb_tiempo.Value = _time_pb - time_parameter
                lb_time.Text = time_parameter.ToString + " seg."
                If time_parameter = 0 Then
                    Me.Close()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
