' Collects the outcome of a certificate check. Certificate.Validate fills Identity,
' StatusInformation and DetailInformation but does not touch Integrity.
#Region "Imports"

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

#End Region

Public Class ValidationDetail

    Private _validation As Boolean = False

    Public Integrity As Boolean = False
    Public Identity As Boolean = False
    Public StatusInformation() As X509ChainStatus
    Public DetailInformation As String
    Public Certificate As New Certificate

#Region "Propierties"
    ''' <summary>
    ''' Reads as True only when both Identity and Integrity are True.
    ''' </summary>
    Public Property Validation As Boolean
        Get
            Return Identity And Integrity
        End Get
        Set(ByVal value As Boolean)
            _validation = value
        End Set
    End Property
#End Region

    Public Sub New()

    End Sub

End Class
