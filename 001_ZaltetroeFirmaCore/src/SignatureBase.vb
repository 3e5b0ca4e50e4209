' Abstract base that holds a Certificate and a hash algorithm, kept as an untyped Object, for
' derived signature classes to share.
#Region "Imports"

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

#End Region

Public MustInherit Class SignatureBase

#Region "Members"

    Private _Certificate As Certificate
    Private _halg As Object

#End Region

#Region "Properties"

    Public Property Certificate As Certificate
        Get
            Return _Certificate
        End Get
        Set(ByVal value As Certificate)
            _Certificate = value
        End Set
    End Property

    Public Property HashAlgoritm As Object
        Get
            Return _halg
        End Get
        Set(ByVal value As Object)
            _halg = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

    Public Sub New(ByRef certificate As Certificate)
        _Certificate = certificate
    End Sub

    ''' <summary>
    ''' Chains to the single-argument constructor to store the certificate, then stores the
    ''' algorithm. Neither ByRef parameter is reassigned, so the caller's variables are unchanged.
    ''' </summary>
    Public Sub New(ByRef certificate As Certificate, ByRef halg As Object)
        Me.New(certificate)
        _halg = halg
    End Sub


#End Region

End Class
