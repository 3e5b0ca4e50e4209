' The tests share one certificate store, and the program's tests one display.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The test certificates of stubs/certificates.sh, made once for the run in a folder of its own and
''' installed into Mono's user stores there, and what the tests start: the programs and xdotool.
''' </summary>
Friend Module TestStore

    Private ReadOnly _files As New Lazy(Of String)(AddressOf Install)

    ''' <summary>The folder with the CAs' and the holders' files; installs them on first use.</summary>
    Public ReadOnly Property Files As String
        Get
            Return _files.Value
        End Get
    End Property

    Public Function Holder(name As String) As X509Certificate2
        Return New X509Certificate2(Path.Combine(Files, name & "-holder.crt"))
    End Function

    Public Function StoreHolder(name As String) As Zaltetro.eFirma.Core.Certificate
        Return Zaltetro.eFirma.Core.Certificates.GetCertificateBySerial(StoreName.My, StoreLocation.CurrentUser, Holder(name).GetSerialNumberString())
    End Function

    Private Function FindRepository() As String
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(folder, "stubs", "certificates.sh"))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return folder
    End Function

    Private Function Install() As String
        Dim root = Path.Combine(Path.GetTempPath(), "zaltetro-tests-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(root, "config"))
        Dim files = Path.Combine(root, "files")
        Dim setup = Start("bash", Path.Combine(FindRepository(), "stubs", "certificates.sh"), files)
        setup.WaitForExit()
        If setup.ExitCode <> 0 Then Throw New InvalidOperationException("certificates.sh: " & setup.StandardError.ReadToEnd())
        Return files
    End Function

    ''' <summary>Starts a program with its output read, in the tests' store.</summary>
    Public Function Start(program As String, ParamArray arguments As String()) As Process
        Dim info As New ProcessStartInfo(program, String.Join(" ", arguments.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Return Process.Start(info)
    End Function

    ''' <summary>Runs xdotool, giving up after 30 seconds; its output.</summary>
    Public Function Xdotool(ParamArray arguments As String()) As String
        Using xdo = Start("timeout", {"30", "xdotool"}.Concat(arguments).ToArray())
            Dim output = xdo.StandardOutput.ReadToEnd()
            xdo.WaitForExit()
            Return output.Trim()
        End Using
    End Function

End Module
