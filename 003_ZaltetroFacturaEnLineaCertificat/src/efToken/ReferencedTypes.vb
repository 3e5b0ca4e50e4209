' Defines the data contracts for the token service's replies: a base reply with a processed flag
' and a list of messages, and a user reply that adds the user's identity fields. Each property
' setter stores a new value only when it differs from the old one, and then raises PropertyChanged
' through the base class's protected raiser, so a bound view gets one notification per change. The
' contract attributes fix element names and order, and which elements must be present. The
' serializer can read a user reply where a base reply is declared, and it keeps unknown elements
' so they are written back out.
Namespace efToken
    ''' <summary>
    ''' KnownType lets the data contract serializer accept a ResponseUser element wherever a
    ''' ResponseBase is declared, such as AutorizeTokenSessionResult. Without it, a derived reply in
    ''' that position would fail to deserialize.
    ''' </summary>
    <System.Serializable()> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
    <System.Runtime.Serialization.DataContractAttribute(Name:="ResponseBase", [Namespace]:="http://tempuri.org/")> _
    <System.Runtime.Serialization.KnownTypeAttribute(GetType(ResponseUser))> _
    Public Class ResponseBase
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Holds elements the contract does not name. The data contract serializer fills it on read
        ''' and writes it back on write. NonSerialized keeps it out of binary serialization of this
        ''' Serializable class.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        Private ProcessedField As Boolean

        ''' <summary>
        ''' OptionalField lets binary deserialization of a stream that lacks this field succeed,
        ''' leaving the field Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private MessageExceptionField As ArrayOfString

        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' IsRequired means deserialization fails when the reply has no Processed element. Because
        ''' it has no Order, it is written before MessageException, whose Order is 1.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)> _
        Public Property Processed() As Boolean
            Get
                Return Me.ProcessedField
            End Get
            Set
                ' Booleans compare by value, so setting True on an instance that is already True
                ' changes nothing and raises no event.
                If Not Me.ProcessedField.Equals(value) Then
                    Me.ProcessedField = value
                    Me.RaisePropertyChanged("Processed")
                End If
            End Set
        End Property

        ''' <summary>
        ''' EmitDefaultValue False leaves the element out when the list is Nothing. IsRequired False
        ''' lets a reply without the element deserialize with this property left Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=False, Order:=1, EmitDefaultValue:=False)> _
        Public Property MessageException() As ArrayOfString
            Get
                Return Me.MessageExceptionField
            End Get
            Set
                ' The check is by reference. Assigning a different list with the same strings
                ' still raises PropertyChanged, while reassigning the same instance after editing
                ' its items raises nothing.
                If Not Object.ReferenceEquals(Me.MessageExceptionField, value) Then
                    Me.MessageExceptionField = value
                    Me.RaisePropertyChanged("MessageException")
                End If
            End Set
        End Property

        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' The base members come first in serialized order. After them come UserId, which has no Order,
    ''' and then User, Names, LegalId and CompanyLegalId by their Order 1 to 4.
    ''' </summary>
    <System.Serializable()> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
    <System.Runtime.Serialization.DataContractAttribute(Name:="ResponseUser", [Namespace]:="http://tempuri.org/")> _
    Public Class ResponseUser
        Inherits ResponseBase

        Private UserIdField As System.Guid

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private UserField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private NamesField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private LegalIdField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private CompanyLegalIdField As String

        ''' <summary>
        ''' Required like Processed: a reply that lacks UserId fails to deserialize rather than
        ''' producing Guid.Empty.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)> _
        Public Property UserId() As System.Guid
            Get
                Return Me.UserIdField
            End Get
            Set
                ' Guid compares by value, so setting the same id again raises no event.
                If Not Me.UserIdField.Equals(value) Then
                    Me.UserIdField = value
                    Me.RaisePropertyChanged("UserId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=False, Order:=1, EmitDefaultValue:=False)> _
        Public Property User() As String
            Get
                Return Me.UserField
            End Get
            Set
                ' The string setters compare references, not text. An equal string built
                ' separately, such as one read from a new reply, still raises PropertyChanged.
                If Not Object.ReferenceEquals(Me.UserField, value) Then
                    Me.UserField = value
                    Me.RaisePropertyChanged("User")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=False, Order:=2, EmitDefaultValue:=False)> _
        Public Property Names() As String
            Get
                Return Me.NamesField
            End Get
            Set
                If Not Object.ReferenceEquals(Me.NamesField, value) Then
                    Me.NamesField = value
                    Me.RaisePropertyChanged("Names")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=False, Order:=3, EmitDefaultValue:=False)> _
        Public Property LegalId() As String
            Get
                Return Me.LegalIdField
            End Get
            Set
                If Not Object.ReferenceEquals(Me.LegalIdField, value) Then
                    Me.LegalIdField = value
                    Me.RaisePropertyChanged("LegalId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=False, Order:=4, EmitDefaultValue:=False)> _
        Public Property CompanyLegalId() As String
            Get
                Return Me.CompanyLegalIdField
            End Get
            Set
                If Not Object.ReferenceEquals(Me.CompanyLegalIdField, value) Then
                    Me.CompanyLegalIdField = value
                    Me.RaisePropertyChanged("CompanyLegalId")
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The messages of a reply, each as a string element.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
    <System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfString", [Namespace]:="http://tempuri.org/", ItemName:="string")> _
    Public Class ArrayOfString
        Inherits System.Collections.Generic.List(Of String)
    End Class

End Namespace
