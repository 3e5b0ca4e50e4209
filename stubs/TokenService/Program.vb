' Stand-in for the portal's token web service (tokenoperations.asmx): a SOAP 1.1 server on
' HttpListener, bound to 127.0.0.1, that answers ValidateUserToken and AutorizeTokenSession as the
' efToken client calls them, and prints one line for each call it answers.
' Usage: TokenService PORT IDENTIFICATION[=NAMES] ...
Imports System.Net
Imports System.Security.Cryptography.Pkcs
Imports System.Xml.Linq

Module Program

    ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    ReadOnly Tempuri As XNamespace = "http://tempuri.org/"
    ReadOnly Users As New Dictionary(Of String, String)

    Sub Main(args As String())
        For Each arg In args.Skip(1)
            Dim parts = arg.Split("="c)
            Users(parts(0)) = If(parts.Length > 1, parts(1), parts(0))
        Next
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & Integer.Parse(args(0)) & "/")
        listener.Start()
        Console.WriteLine("TokenService on 127.0.0.1:" & args(0) & ", users: " & String.Join(", ", Users.Keys))
        Do
            Dim context = listener.GetContext()
            Dim reply As XElement
            Try
                Dim operation = XDocument.Load(context.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
                Select Case operation.Name.LocalName
                    Case "ValidateUserToken" : reply = ValidateUserToken(operation)
                    Case "AutorizeTokenSession" : reply = AutorizeTokenSession(operation)
                    Case Else : Throw New InvalidOperationException("Unknown operation " & operation.Name.LocalName)
                End Select
            Catch ex As Exception
                Console.WriteLine("Fault: " & ex.Message)
                context.Response.StatusCode = 500
                reply = New XElement(Soap + "Fault", New XElement("faultcode", "soap:Client"), New XElement("faultstring", ex.Message))
            End Try
            Dim body = Text.Encoding.UTF8.GetBytes(New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap),
                New XElement(Soap + "Body", reply)).ToString(SaveOptions.DisableFormatting))
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    Function Value(operation As XElement, name As String) As String
        Dim element = operation.Element(Tempuri + name)
        Return If(element Is Nothing, "", element.Value)
    End Function

    Function ValidateUserToken(operation As XElement) As XElement
        Dim id = Value(operation, "IdentificationId")
        Dim result As New XElement(Tempuri + "ValidateUserTokenResult")
        If Users.ContainsKey(id) Then
            result.Add(New XElement(Tempuri + "Processed", True), New XElement(Tempuri + "UserId", UserGuid(id)),
                New XElement(Tempuri + "User", id), New XElement(Tempuri + "Names", Users(id)), New XElement(Tempuri + "LegalId", id))
        Else
            result.Add(Refusal(NotRegistered(id)),
                New XElement(Tempuri + "UserId", Guid.Empty))
        End If
        Console.WriteLine("ValidateUserToken " & id & ": Processed " & result.Element(Tempuri + "Processed").Value)
        Return New XElement(Tempuri + "ValidateUserTokenResponse", result)
    End Function

    Function AutorizeTokenSession(operation As XElement) As XElement
        Dim session = Value(operation, "SessionID")
        Dim id = Value(operation, "IdentificationId")
        Dim reason As String = Nothing
        If session = "" Then
            reason = "La sesión está vacía."
        ElseIf Not Users.ContainsKey(id) Then
            reason = NotRegistered(id)
        Else
            Try
                Dim cms As New SignedCms
                cms.Decode(Convert.FromBase64String(Value(operation, "SessionSignature")))
            Catch ex As Exception
                reason = "La firma de la sesión no es válida: " & ex.Message
            End Try
        End If
        Dim result As New XElement(Tempuri + "AutorizeTokenSessionResult")
        result.Add(If(reason Is Nothing, New XElement(Tempuri + "Processed", True), Refusal(reason)))
        Console.WriteLine("AutorizeTokenSession " & session & " " & id & ": Processed " & (reason Is Nothing) & If(reason Is Nothing, "", " (" & reason & ")"))
        Return New XElement(Tempuri + "AutorizeTokenSessionResponse", result)
    End Function

    Function NotRegistered(id As String) As String
        Return "El usuario con identificación " & id & " no está registrado para ingresar por Token."
    End Function

    Function Refusal(message As String) As Object()
        Return {New XElement(Tempuri + "Processed", False), New XElement(Tempuri + "MessageException", New XElement(Tempuri + "string", message))}
    End Function

    Function UserGuid(id As String) As Guid
        Using md5 = Global.System.Security.Cryptography.MD5.Create()
            Return New Guid(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(id)))
        End Using
    End Function

End Module
