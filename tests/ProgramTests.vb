Imports System.Net
Imports System.ServiceModel
Imports Zaltetro.eFirma.Core
Imports Zaltetro.FacturaEnLinea.CertificateTool.efToken

''' <summary>
''' The program as the portal opens it, under the display of the run (xvfb-run), against the token
''' service stand-in that knows only the SECURITY DATA holder.
''' </summary>
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' The only identification the token service is started with; the bce holder's 0912345678 is
    ''' therefore refused.
    ''' </summary>
    Private Const Known As String = "1712345678"
    Private ReadOnly Service As Process
    ''' <summary>
    ''' OutputDataReceived fires on another thread while tests read the queue, hence a concurrent
    ''' collection.
    ''' </summary>
    Private ReadOnly ServiceOutput As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly Url As String
    ''' <summary>
    ''' Set by each Open and killed in Dispose; it stays Nothing in tests that only call the
    ''' service.
    ''' </summary>
    Private Program As Process

    Public Sub New()
        ' The programs that the tests start use the tests' store, installed here.
        Dim files = TestStore.Files
        ' Binding to port 0 makes the system pick a free port. The listener is stopped at once so
        ' that the service can bind that port.
        Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port = DirectCast(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Url = "http://127.0.0.1:" & port & "/tokenoperations.asmx"
        Service = TestStore.Start("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TokenService.exe"), port.ToString(), Known & "=JUAN CARLOS PEREZ LOPEZ")
        AddHandler Service.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then ServiceOutput.Enqueue(e.Data)
        Service.BeginOutputReadLine()
        ' The service prints its first line only after its listener has started, so requests can
        ' be sent from here on.
        WaitFor(Function() ServiceOutput.Count > 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Program is Nothing when a test never opened it, and either process may already have
        ' exited.
        For Each running In {Program, Service}
            If running IsNot Nothing AndAlso Not running.HasExited Then running.Kill()
        Next
    End Sub

    Private Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim until = DateTime.Now.AddSeconds(seconds)
        ' Polls every 100 ms and throws TimeoutException once the limit passes, 30 seconds by
        ' default.
        While Not condition()
            If DateTime.Now > until Then Throw New TimeoutException()
            Threading.Thread.Sleep(100)
        End While
    End Sub

    Private Function Served(line As String) As Boolean
        ' The line must match exactly, including case: ValidateUserToken logs "true" from the XML
        ' value, while AutorizeTokenSession logs "True" from the Boolean.
        Return ServiceOutput.Contains(line)
    End Function

    ''' <summary>Opens the program with a link and waits for its main window or a message; the main window, or Nothing.</summary>
    Private Function Open(ParamArray link As String()) As String
        Program = TestStore.Start("mono", {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Zaltetro.FacturaEnLinea.CertificateTool.exe")}.Concat(link).ToArray())
        ' --sync blocks until a visible window is titled exactly eFirma or OK. The next search
        ' then tells the main window from a message.
        Xdotool("search", "--sync", "--onlyvisible", "--name", "^(eFirma|OK)$")
        Dim main = Xdotool("search", "--onlyvisible", "--name", "^eFirma$")
        ' xdotool prints nothing when no window matches, so empty output means no main window.
        Return If(main = "", Nothing, main)
    End Function

    ''' <summary>Waits for a message box (its button OK) and closes it.</summary>
    Private Sub CloseMessage()
        Xdotool("search", "--sync", "--onlyvisible", "--name", "^OK$")
        Xdotool("key", "Return")
        ' Waits until the message window is gone, so a later search cannot find the old one.
        WaitFor(Function() Xdotool("search", "--onlyvisible", "--name", "^OK$") = "")
    End Sub

    Private Function Link(Optional query As String = Nothing) As String
        ' The default query passes p1=120, the service URL as p2, and version 1.0.0; the other
        ' tests change one of these at a time.
        Return "elrorex://abc123?" & If(query, "p1=120&p2=" & Url & "&v=1.0.0")
    End Function

    ''' <summary>Clicks a point of the main window given as the designer places it; Mono scales the form.</summary>
    Private Sub Click(window As String, x As Integer, y As Integer)
        ' The --shell output has lines such as WIDTH=920; Substring(6) and Substring(7) skip
        ' "WIDTH=" and "HEIGHT=".
        Dim size = Xdotool("getwindowgeometry", "--shell", window).Split({vbLf}, StringSplitOptions.None)
        Dim width = Integer.Parse(size.First(Function(l) l.StartsWith("WIDTH=")).Substring(6))
        Dim height = Integer.Parse(size.First(Function(l) l.StartsWith("HEIGHT=")).Substring(7))
        ' Scales from the 460 by 327 designer size with integer division. For example, x 370 in a
        ' window 920 wide becomes 370 * 920 \ 460 = 740.
        Xdotool("mousemove", "--window", window, (x * width \ 460).ToString(), (y * height \ 327).ToString(), "click", "1")
    End Sub

    ''' <summary>Presses "Leer Certificado" and, in the selection dialog, chooses a holder or cancels.</summary>
    Private Sub ReadCertificate(window As String, holder As String)
        Click(window, 370, 64)
        Xdotool("search", "--sync", "--onlyvisible", "--name", "^Zaltetro - eFirma \(Certificados\)$")
        If holder Is Nothing Then
            Xdotool("key", "Escape")
            Return
        End If
        ' Down presses move from the preselected first row. This relies on the dialog listing the
        ' certificates in the same order as this search.
        Dim listed = Certificates.GetCertificatesForDigitalSignature(StoreName.My, StoreLocation.CurrentUser).Cast(Of X509Certificate2)().ToList()
        Dim chosen = TestStore.Holder(holder).Thumbprint
        ' If the holder is not listed, FindIndex gives -1, the loop runs zero times, and the first
        ' row is taken.
        For i = 1 To listed.FindIndex(Function(c) c.Thumbprint = chosen)
            Xdotool("key", "Down")
        Next
        Xdotool("key", "Return")
    End Sub

    <Fact>
    Public Sub ClientCallsTheTokenService()
        ' Calls the service through the generated client directly, without starting the program.
        Dim client As New tokenoperationsSoapClient(New BasicHttpBinding(), New EndpointAddress(Url))
        Dim signature = New Zaltetro.eFirma.PKCS7.PKCS7SignatureSimple(TestStore.StoreHolder("securitydata")).SignBytes(New Byte() {1, 2, 3}, True)

        Dim user = client.ValidateUserToken(Known)
        Assert.True(user.Processed)
        Assert.Equal("JUAN CARLOS PEREZ LOPEZ", user.Names)
        Assert.Equal(Known, client.ValidateUserTokenAsync(Known).Result.Body.ValidateUserTokenResult.LegalId)
        Assert.True(client.AutorizeTokenSession("abc123", Known, signature).Processed)
        Assert.True(client.AutorizeTokenSessionAsync("abc124", Known, signature).Result.Body.AutorizeTokenSessionResult.Processed)
        ' The session passed to the asynchronous call, abc124, must appear in the service's log
        ' line.
        Assert.True(Served("AutorizeTokenSession abc124 " & Known & ": Processed True"))
    End Sub

    <Fact>
    Public Sub ClientReadsTheRefusalMessages()
        Dim refused = New tokenoperationsSoapClient(New BasicHttpBinding(), New EndpointAddress(Url)).ValidateUserToken("0912345678")
        Assert.False(refused.Processed)
        ' Assert.Single requires exactly one refusal message, and that message must name the
        ' identification.
        Assert.Contains("0912345678", Assert.Single(refused.MessageException))
    End Sub

    <Fact>
    Public Sub LinkStartsTheCountdownAndClosesAtZero()
        ' With p1=2 the program must show its main window and then exit by itself within 15
        ' seconds.
        Assert.NotNull(Open(Link("p1=2&p2=" & Url & "&v=1.0.0")))
        Assert.True(Program.WaitForExit(15000))
    End Sub

    <Fact>
    Public Sub BadLinksAreRefused()
        ' Each query breaks one thing: an unknown version, p1 of zero, an empty p2, an unreachable
        ' host, or p3 in place of p2. Each is also tried with the http scheme.
        For Each query In {"p1=120&p2=" & Url & "&v=9.9.9", "p1=0&p2=" & Url & "&v=1.0.0", "p1=120&p2=&v=1.0.0", "p1=120&p2=http://example.invalid/tokenoperations.asmx&v=1.0.0", "p1=120&p3=" & Url & "&v=1.0.0"}
            For Each started In {Link(query), Link(query).Replace("elrorex://", "http://")}
                Assert.Null(Open(started))
                CloseMessage()
                ' On failure, the message passed to Assert.True shows which link was used.
                Assert.True(Program.WaitForExit(15000), started)
            Next
        Next
        ' With no link at all, only a message window may appear.
        Assert.Null(Open())
        CloseMessage()
    End Sub

    <Fact>
    Public Sub HolderLogsInWithTheToken()
        Dim window = Open(Link())
        ReadCertificate(window, "securitydata")
        WaitFor(Function() Served("ValidateUserToken " & Known & ": Processed true"))
        ' Shown once the form is done with the reading, when the selection dialog is gone too.
        WaitFor(Function() Xdotool("search", "--onlyvisible", "--name", "^Certificado de JUAN CARLOS PEREZ LOPEZ$") <> "")

        ' A point in the main window that, once a holder has been read, makes the program
        ' authorize the session.
        Click(window, 389, 257)
        ' abc123 is the host part of the link, sent as the session.
        WaitFor(Function() Served("AutorizeTokenSession abc123 " & Known & ": Processed True"))
        CloseMessage()
        Assert.True(Program.WaitForExit(15000))
    End Sub

    <Fact>
    Public Sub UnknownHolderAndCancelLeaveNothingToAuthorize()
        Dim window = Open(Link())
        ' Cancelling first must send nothing; the count below allows exactly one
        ' ValidateUserToken, the one for bce.
        ReadCertificate(window, Nothing)
        ReadCertificate(window, "bce")
        WaitFor(Function() Served("ValidateUserToken 0912345678: Processed false"))
        CloseMessage()

        Click(window, 389, 257)
        CloseMessage()
        ' Without an authorized holder, the program must still be running after 2 seconds.
        Assert.False(Program.WaitForExit(2000))
        Assert.Equal(1, ServiceOutput.Where(Function(l) l.StartsWith("ValidateUserToken")).Count())
        Assert.DoesNotContain(ServiceOutput, Function(l) l.StartsWith("AutorizeTokenSession"))
    End Sub

End Class
