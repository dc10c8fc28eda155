' Verifies a developer license string against an RSA public key embedded in the class, through one
' shared LicenseVerification instance. All state is shared: the content is set through
' DeveloperLicenseContent (TLLInterface copies it from its init chunk), and
' ValidateDeveloperLicense checks it, keeping the error text and parsed License in shared fields.
' The instance members in the COM region forward to the shared ones, because COM clients can only
' reach instance members.
Imports System.Xml.Serialization

Public Class DeveloperLicense

    Private Shared AuthorPublicKeyS As String = "<RSAKeyValue><Modulus>tbKx/4vhO91mVl4VcLfaIDGl4xUbTTR1tFsyWuJen7NXQICNcnuOmtq/E87jB41aD0DH2/ObuBmKJJJaystuqPaFqP1ph1LojupwCmCxA4IRSprLTJvj02pXsTXU6plEKaCGQ9FxFmLVG/Zv61Y0jFXh6Qxf+/gJjTefgZyMY9yYzHnTs4ZpbOG5lmsdE8IT0NWZVih1odttOwnTRv5QQMu0pYotQB1mBuBdagNKXHxJqNFkU3NQJ70MEihbEUMedOVfxoPSmMhUJYPAz6e4jAY+oseUuhRcMMMBscV04JIgs7IRFVY561vh/YFleCmQJ5Nz3iNwRbZ+BK2iE0psqw==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    Private Shared AuthorLicenseVerifier As LicenseVerification = New LicenseVerification(AuthorPublicKey)
    ''' <summary>
    ''' Receives, through the ByRef argument, the License produced by the last
    ''' ValidateDeveloperLicense call.
    ''' </summary>
    Private Shared _authorLicenseObject As License = Nothing
    Private Shared _validationError As String = String.Empty
    Private Shared DeveloperLicenseContentS As String = String.Empty

    Public Shared Property DeveloperLicenseContent() As String
        Get
            Return DeveloperLicenseContentS
        End Get
        Set(ByVal value As String)
            DeveloperLicenseContentS = value
        End Set
    End Property
    Public Shared ReadOnly Property AuthorPublicKey() As String
        Get
            Return AuthorPublicKeyS
        End Get
    End Property


    ''' <summary>
    ''' Checks the shared content set earlier and writes the error text into _validationError,
    ''' replacing the previous one. ValidationError exposes that text.
    ''' </summary>
    Public Shared Function ValidateDeveloperLicense() As Boolean
        Return AuthorLicenseVerifier.VerifyLicenseString(DeveloperLicenseContent, _validationError, _authorLicenseObject)
    End Function
    ''' <summary>
    ''' Checks any string without touching the shared fields. The caller gets the license and the
    ''' error only through the optional ByRef arguments.
    ''' </summary>
    Public Shared Function CheckDeveloperLicenseString(ByVal strLicense As String, Optional ByRef l As License = Nothing, Optional ByRef strErr As String = Nothing) As Boolean
        Return AuthorLicenseVerifier.VerifyLicenseString(strLicense, strErr, l)
    End Function

    Public Shared ReadOnly Property ValidationError() As String
        Get
            Return _validationError
        End Get
    End Property


#Region "COM-visibility methods"

    ''' <summary>
    ''' Instance wrappers share the static state, so every instance sees the same content and error.
    ''' </summary>
    Public ReadOnly Property iValidationError() As String
        Get
            Return ValidationError
        End Get
    End Property 'iValidationError
    Public Function iValidateDeveloperLicense() As Boolean
        Return ValidateDeveloperLicense()
    End Function
    Public Property iDeveloperLicenseContent() As String
        Get
            Return DeveloperLicenseContent
        End Get
        Set(ByVal value As String)
            DeveloperLicenseContent = value
        End Set
    End Property
#End Region

End Class
