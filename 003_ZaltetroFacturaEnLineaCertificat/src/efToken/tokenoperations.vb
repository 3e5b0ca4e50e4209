' Declares the SOAP contract of the token service, with two operations: one authorizes a signed
' session and one validates a user's token. It also defines a client that calls them over a WCF
' channel. Each operation has a message-level form taking request and reply objects, and a
' convenience form taking plain values. The convenience form builds the request body, calls the
' message-level form through the interface, and in its synchronous version unwraps the result. The
' Task forms run the synchronous channel call on a thread-pool task, and the classes at the end
' fix the SOAP body element names and member order.
Option Strict Off
Option Explicit On


Namespace efToken
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="efToken.tokenoperationsSoap")>  _
    Public Interface tokenoperationsSoap

        ''' <summary>
        ''' The synchronous and Task forms share one Action, so WCF treats them as a single
        ''' operation with two calling styles. ReplyAction "*" means the reply action is not fixed
        ''' to a specific value.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AutorizeTokenSession", ReplyAction:="*")>  _
        Function AutorizeTokenSession(ByVal request As efToken.AutorizeTokenSessionRequest) As efToken.AutorizeTokenSessionResponse

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AutorizeTokenSession", ReplyAction:="*")>  _
        Function AutorizeTokenSessionAsync(ByVal request As efToken.AutorizeTokenSessionRequest) As System.Threading.Tasks.Task(Of efToken.AutorizeTokenSessionResponse)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ValidateUserToken", ReplyAction:="*")>  _
        Function ValidateUserToken(ByVal request As efToken.ValidateUserTokenRequest) As efToken.ValidateUserTokenResponse

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ValidateUserToken", ReplyAction:="*")>  _
        Function ValidateUserTokenAsync(ByVal request As efToken.ValidateUserTokenRequest) As System.Threading.Tasks.Task(Of efToken.ValidateUserTokenResponse)
    End Interface

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class tokenoperationsSoapClient
        Inherits System.ServiceModel.ClientBase(Of efToken.tokenoperationsSoap)
        Implements efToken.tokenoperationsSoap

        ''' <summary>
        ''' Reads the client endpoint from application configuration. This parameterless form needs
        ''' exactly one endpoint for this contract there.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' remoteAddress replaces the address of the named endpoint while keeping that endpoint's
        ''' binding.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration, because both the binding and the address are supplied in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' EditorBrowsable Advanced hides this message-level form from IntelliSense. It passes the
        ''' request unchanged to the channel, which ClientBase opens on first use.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function AutorizeTokenSession(ByVal request As efToken.AutorizeTokenSessionRequest) As efToken.AutorizeTokenSessionResponse Implements efToken.tokenoperationsSoap.AutorizeTokenSession
            Return MyBase.Channel.AutorizeTokenSession(request)
        End Function

        ''' <summary>
        ''' Returns the base reply type. When the service sends a ResponseUser, the returned object
        ''' is that subtype, which the known type on ResponseBase allows.
        ''' </summary>
        Public Function AutorizeTokenSession(ByVal SessionID As String, ByVal IdentificationId As String, ByVal SessionSignature() As Byte) As efToken.ResponseBase
            Dim inValue As efToken.AutorizeTokenSessionRequest = New efToken.AutorizeTokenSessionRequest()
            inValue.Body = New efToken.AutorizeTokenSessionRequestBody()
            inValue.Body.SessionID = SessionID
            inValue.Body.IdentificationId = IdentificationId
            inValue.Body.SessionSignature = SessionSignature
            ' Casting to the interface routes the call through the Implements method, so both
            ' forms share one path to the channel. A reply with no body makes the next line throw
            ' NullReferenceException.
            Dim retVal As efToken.AutorizeTokenSessionResponse = CType(Me, efToken.tokenoperationsSoap).AutorizeTokenSession(inValue)
            Return retVal.Body.AutorizeTokenSessionResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function AutorizeTokenSessionAsync(ByVal request As efToken.AutorizeTokenSessionRequest) As System.Threading.Tasks.Task(Of efToken.AutorizeTokenSessionResponse) Implements efToken.tokenoperationsSoap.AutorizeTokenSessionAsync
            ' Mono's WCF reads the reply of a Task operation as a wrapper of its own, so the task runs
            ' the synchronous call of the same operation.
            Dim channel = MyBase.Channel
            ' Channel is read on the calling thread before the task starts. Faults and timeouts
            ' from the call surface when the returned task is awaited, not at this point.
            Return System.Threading.Tasks.Task.Run(Function() channel.AutorizeTokenSession(request))
        End Function

        ''' <summary>
        ''' Unlike the synchronous overload, the task yields the whole response, so the caller reads
        ''' Body.AutorizeTokenSessionResult after awaiting it.
        ''' </summary>
        Public Function AutorizeTokenSessionAsync(ByVal SessionID As String, ByVal IdentificationId As String, ByVal SessionSignature() As Byte) As System.Threading.Tasks.Task(Of efToken.AutorizeTokenSessionResponse)
            Dim inValue As efToken.AutorizeTokenSessionRequest = New efToken.AutorizeTokenSessionRequest()
            inValue.Body = New efToken.AutorizeTokenSessionRequestBody()
            inValue.Body.SessionID = SessionID
            inValue.Body.IdentificationId = IdentificationId
            inValue.Body.SessionSignature = SessionSignature
            Return CType(Me, efToken.tokenoperationsSoap).AutorizeTokenSessionAsync(inValue)
        End Function

        ''' <summary>
        ''' Implements the interface member under a prefixed name. ValidateUserToken(String) reaches
        ''' it through the interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function efToken_tokenoperationsSoap_ValidateUserToken(ByVal request As efToken.ValidateUserTokenRequest) As efToken.ValidateUserTokenResponse Implements efToken.tokenoperationsSoap.ValidateUserToken
            Return MyBase.Channel.ValidateUserToken(request)
        End Function

        ''' <summary>
        ''' Sends only the identification id and returns the user reply. For example, an id of
        ''' Nothing is left out of the request body because that member has EmitDefaultValue False,
        ''' so the service receives an empty ValidateUserToken element.
        ''' </summary>
        Public Function ValidateUserToken(ByVal IdentificationId As String) As efToken.ResponseUser
            Dim inValue As efToken.ValidateUserTokenRequest = New efToken.ValidateUserTokenRequest()
            inValue.Body = New efToken.ValidateUserTokenRequestBody()
            inValue.Body.IdentificationId = IdentificationId
            Dim retVal As efToken.ValidateUserTokenResponse = CType(Me, efToken.tokenoperationsSoap).ValidateUserToken(inValue)
            Return retVal.Body.ValidateUserTokenResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function efToken_tokenoperationsSoap_ValidateUserTokenAsync(ByVal request As efToken.ValidateUserTokenRequest) As System.Threading.Tasks.Task(Of efToken.ValidateUserTokenResponse) Implements efToken.tokenoperationsSoap.ValidateUserTokenAsync
            ' Same pattern as AutorizeTokenSessionAsync: the channel is captured first, and the
            ' synchronous call runs on a pool thread.
            Dim channel = MyBase.Channel
            Return System.Threading.Tasks.Task.Run(Function() channel.ValidateUserToken(request))
        End Function

        ''' <summary>
        ''' Returns the whole response task. The user reply is in Body.ValidateUserTokenResult once
        ''' the task completes.
        ''' </summary>
        Public Function ValidateUserTokenAsync(ByVal IdentificationId As String) As System.Threading.Tasks.Task(Of efToken.ValidateUserTokenResponse)
            Dim inValue As efToken.ValidateUserTokenRequest = New efToken.ValidateUserTokenRequest()
            inValue.Body = New efToken.ValidateUserTokenRequestBody()
            inValue.Body.IdentificationId = IdentificationId
            Return CType(Me, efToken.tokenoperationsSoap).ValidateUserTokenAsync(inValue)
        End Function
    End Class
    ''' <summary>
    ''' Request and reply messages of the two operations. Each body is the wrapper element of its
    ''' operation in http://tempuri.org/, with its members in the order given.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AutorizeTokenSessionRequest
        ''' <summary>
        ''' The message is unwrapped, so this member alone forms the SOAP body, as an element named
        ''' after the operation with no extra wrapper around it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AutorizeTokenSession", [Namespace]:="http://tempuri.org/", Order:=0)> _
        Public Body As efToken.AutorizeTokenSessionRequestBody
    End Class

    ''' <summary>
    ''' Order fixes the sequence SessionID, IdentificationId, SessionSignature, and EmitDefaultValue
    ''' False drops any member left Nothing. The data contract serializer writes the signature bytes
    ''' as base64 text.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")> _
    Public Class AutorizeTokenSessionRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public SessionID As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public IdentificationId As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public SessionSignature() As Byte
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AutorizeTokenSessionResponse
        ''' <summary>
        ''' The body is the element named after the operation with Response appended, and its single
        ''' member carries the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AutorizeTokenSessionResponse", [Namespace]:="http://tempuri.org/", Order:=0)> _
        Public Body As efToken.AutorizeTokenSessionResponseBody
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")> _
    Public Class AutorizeTokenSessionResponseBody
        ''' <summary>
        ''' Declared as ResponseBase, so it can hold a ResponseUser sent by the service.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public AutorizeTokenSessionResult As efToken.ResponseBase
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class ValidateUserTokenRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidateUserToken", [Namespace]:="http://tempuri.org/", Order:=0)> _
        Public Body As efToken.ValidateUserTokenRequestBody
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")> _
    Public Class ValidateUserTokenRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public IdentificationId As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class ValidateUserTokenResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidateUserTokenResponse", [Namespace]:="http://tempuri.org/", Order:=0)> _
        Public Body As efToken.ValidateUserTokenResponseBody
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")> _
    Public Class ValidateUserTokenResponseBody
        ''' <summary>
        ''' Not required, so a reply that omits the result leaves it Nothing, and the synchronous
        ''' ValidateUserToken then returns Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public ValidateUserTokenResult As efToken.ResponseUser
    End Class
End Namespace
