Imports System.IO
Imports System.Threading
Namespace EasyIntegration
Public Class TLLInterface

    ''' <summary>
    ''' Permits a single ComInitialize call. If initialization throws before the flag is cleared,
    ''' another attempt stays possible.
    ''' </summary>
    Private ComInitializeAllowed As Boolean = True

    Public Sub New(initchunk() As Byte, Optional ByVal ChunkKey As String = "CHUNK_KEY_PLACEHOLDER")
        InitializeTranslations()
        ComInitializeBytes(initchunk, ChunkKey)
    End Sub

    Public Sub New(chunk As TLLInitChunk)
        InitializeTranslations()
        ComInitializeObj(chunk)
    End Sub

    ''' <summary>
    ''' Leaves _initChunk Nothing. ComInitializeObj or ComInitializeBytes must follow, or
    ''' IsLicenseValid, Register's storing step and the online calls fail with
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New()
        InitializeTranslations()
    End Sub

    Private _initChunk As TLLInitChunk = Nothing


    Public Property HWID As HardwareID = New HardwareID()
    Public Property LicenseVerificator As LicenseVerification = New LicenseVerification()
    Public Property LastVerificationResult As String = String.Empty
    Public Property RegistrationFormTranslations As List(Of String) = New List(Of String)()
    Public ReadOnly Property InitChunk As TLLInitChunk
        Get
            Return _initChunk
        End Get
    End Property

#Region "COM compatity routine"
    ''' <summary>
    ''' The verificator's key and password are set before IsLicenseValid runs. IsLicenseValid is
    ''' called only to fill LastVerificationResult and MyLicense, and its Boolean is discarded.
    ''' </summary>
    Public Sub ComInitializeObj(chunk As TLLInitChunk)
        If Not ComInitializeAllowed Then Throw New Exception("ComInitialization: Already initialized")
        _initChunk = chunk
        LicenseVerificator.SetPublicKey(_initChunk.PublicKey)
        LicenseVerificator.ObfuscationPassword = _initChunk.ObfuscationPass

        InitializeDeveloperLicense()
        IsLicenseValid()
        ComInitializeAllowed = False
    End Sub
    ''' <summary>
    ''' Same sequence as ComInitializeObj, but the chunk comes from encrypted bytes.
    ''' </summary>
    Public Sub ComInitializeBytes(ByVal initchunk() As Byte, Optional ByVal ChunkKey As String = "CHUNK_KEY_PLACEHOLDER")
        If Not ComInitializeAllowed Then Throw New Exception("ComInitialization: Already initialized")
        InitializeLicense(initchunk, ChunkKey)
        InitializeDeveloperLicense()
        IsLicenseValid()
        ComInitializeAllowed = False
    End Sub
#End Region

    Private _rijndael As Rijndael = New Rijndael()
    Private Sub InitializeLicense(initchunk() As Byte, ChunkKey As String)
        ' The bytes are passed to DecryptString as Base64 text with ChunkKey. The decrypted text
        ' must be JSON for a TLLInitChunk.
        Dim b64 As String = Convert.ToBase64String(initchunk)
        Dim ini As String = _rijndael.DecryptString(b64, ChunkKey)
        _initChunk = JsonHelper.JsonDeserialize(Of TLLInitChunk)(ini)

        LicenseVerificator.SetPublicKey(_initChunk.PublicKey)
        LicenseVerificator.ObfuscationPassword = _initChunk.ObfuscationPass
    End Sub

    ''' <summary>
    ''' The list is cleared first, so repeated calls do not append. It always ends with 36 entries,
    ''' the last 11 of them empty. ShowRegistrationForm hands the same list object to the form.
    ''' </summary>
    Private Sub InitializeTranslations()
        RegistrationFormTranslations.Clear()
        RegistrationFormTranslations.Add("Software le llave de licencia válida")
        RegistrationFormTranslations.Add("Ingrese la clave de licencia")
        RegistrationFormTranslations.Add("Selecione la clave de licencia")
        RegistrationFormTranslations.Add("Fichier de clé")
        RegistrationFormTranslations.Add("Cliente")
        RegistrationFormTranslations.Add("Apellido")
        RegistrationFormTranslations.Add("Dirección de correo electrónico")
        RegistrationFormTranslations.Add("Clave de producto")
        RegistrationFormTranslations.Add("Texto de error")
        RegistrationFormTranslations.Add("Reanudar tamaño")
        RegistrationFormTranslations.Add("Mostrar ayuda")
        RegistrationFormTranslations.Add("Registrarse automáticamente (en línea)")
        RegistrationFormTranslations.Add("Comprar producto")
        RegistrationFormTranslations.Add("Aceptar")
        RegistrationFormTranslations.Add("Cancelar")
        RegistrationFormTranslations.Add("Opciones avanzadas")
        RegistrationFormTranslations.Add("CLAVE DE LICENCIA")
        RegistrationFormTranslations.Add("COMPRAR PRODUCTO")
        RegistrationFormTranslations.Add("PROBAR PRODUCTO")
        RegistrationFormTranslations.Add("REACTIVAR AUTOMÁTICAMENTE")
        RegistrationFormTranslations.Add("ACTIVAR MANUALMENTE")
        RegistrationFormTranslations.Add("¿Necesita clave de producto?")
        RegistrationFormTranslations.Add("¿Necesita clave de licencia?")
        RegistrationFormTranslations.Add("Clave de producto pedido")
        RegistrationFormTranslations.Add("Clave de licencia desconocida")
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
        RegistrationFormTranslations.Add(String.Empty)
    End Sub

    Public ReadOnly Property MyLicense As License
        Get
            Return _myLicense
        End Get
    End Property
    Private _myLicense As License

    Public Function IsLicenseValid() As Boolean
        ' TryCast yields Nothing when the value is missing or is not binary, for example a string
        ' value; that counts as no license. GetValue throws if the path does not start with a
        ' valid root key name.
        Dim bLicense As Byte() = TryCast(Microsoft.Win32.Registry.GetValue(_initChunk.LicenseRegistryFullPath, _initChunk.RegistryValueName, Nothing), Byte())

        If bLicense IsNot Nothing Then

            ' Register stored the decoded bytes, so they are re-encoded as Base64 for
            ' verification. On failure, LastVerificationResult keeps the error text written by
            ' VerifyLicenseString.
            Dim licenseString As String = Convert.ToBase64String(bLicense)
            Dim v As Boolean = LicenseVerificator.VerifyLicenseString(licenseString, LastVerificationResult, _myLicense)
            If v Then LastVerificationResult = "Зарегистрировано"
            Return v
        Else
            LastVerificationResult = "Нет лицензии"
            Return False
        End If
    End Function

    ''' <summary>
    ''' The same value is sent as HARDWAREID in every request.
    ''' </summary>
    Public Function GetActualHardwareID() As String
        Return HWID(False)
    End Function

    Private Sub InitializeDeveloperLicense()
        DeveloperLicense.DeveloperLicenseContent = _initChunk.TLLLicense
    End Sub

    Private Function GetLicenseKeyPath() As String
        Dim AppFolder As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' The backslash is added only when missing, so "C:\App" becomes "C:\App\TLLLicense.key".
        If Not AppFolder.EndsWith("\") Then AppFolder += "\"
        Return AppFolder + "TLLLicense.key"
    End Function

    ''' <summary>
    ''' Accepts either a path to a license file or the license text itself. The result is the
    ''' success marker, the verifier's error text, or an exception message; this method never
    ''' throws.
    ''' </summary>
    Public Function Register(ByVal strLicense As String) As String
        Try
            Dim strErr As String = String.Empty
            If File.Exists(strLicense) Then
                Try
                    ' Spaces are turned back into '+', so Base64 whose plus signs arrived as
                    ' spaces still decodes. The decode only tests validity; if it throws, the
                    ' file's raw bytes are Base64-encoded instead.
                    Dim Text As String = File.ReadAllText(strLicense).Replace(" ", "+")
                    Dim b64 As Byte() = Convert.FromBase64String(Text)
                    strLicense = Text
                Catch ex As Exception
                    Dim l64 As Byte() = File.ReadAllBytes(strLicense)
                    strLicense = Convert.ToBase64String(l64).Replace(" ", "+")
                End Try
            End If

            ' Only a license that passes verification is written. It is stored as decoded binary,
            ' which IsLicenseValid re-encodes.
            If LicenseVerificator.VerifyLicenseString(strLicense, strErr, _myLicense) = True Then
                Dim Lb64 As Byte() = Convert.FromBase64String(strLicense.Replace(" ", "+"))
                Microsoft.Win32.Registry.SetValue(_initChunk.LicenseRegistryFullPath, _initChunk.RegistryValueName, Lb64, Microsoft.Win32.RegistryValueKind.Binary)
                Return "Зарегистрировано"
            Else
                Return strErr
            End If
        Catch ex As Exception
            ' Bad Base64, or a denied or invalid registry write, comes back as a message rather
            ' than an exception.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The EMAIL line is added only when an address is given. If the reply does not register, the
    ''' raw reply is returned as the error.
    ''' </summary>
    Public Function ActivateTrial(Optional ByVal Email As String = "") As String

        Dim Request As String = "ACTIVATE TRIAL" + vbNewLine + "HARDWAREID: " + HWID(False) + vbNewLine + "APIKEY: " + CStr(_initChunk.ProductID)
        If Email <> String.Empty Then Request += vbNewLine + "EMAIL: " + Email
        Dim resp As String = HttpHelper.GetHttpResponse(_initChunk.APIURL, Request, "ERROR")
        If Register(resp) = "Зарегистрировано" Then
            Return "Зарегистрировано"
        Else
            Return resp
        End If

    End Function

    ''' <summary>
    ''' The apartment state is set before Start, as required. The thread is a foreground thread, so
    ''' it can keep the process alive until the request ends. Its result is discarded.
    ''' </summary>
    Public Sub AsyncSilentReactivation()
        Dim th As Thread = New Thread(AddressOf ThreadingMethod_Reactivation)
        th.TrySetApartmentState(ApartmentState.STA)
        th.Start()
    End Sub
    Private Sub ThreadingMethod_Reactivation()
        Me.ActivateHWID()
    End Sub

    ''' <summary>
    ''' Asks for a license using only the hardware ID and product ID, with no key.
    ''' </summary>
    Public Function ActivateHWID() As String

        Dim Request As String = "ACTIVATEHWID" + vbNewLine + "HARDWAREID: " + HWID(False) + vbNewLine + "APIKEY: " + CStr(_initChunk.ProductID)
        Dim resp As String = HttpHelper.GetHttpResponse(_initChunk.APIURL, Request, "ERROR")
        If Register(resp) = "Зарегистрировано" Then
            Return "Зарегистрировано"
        Else
            Return resp
        End If
    End Function

    Public Function ShowRegistrationForm(ByVal Owner As Windows.Forms.Form, Optional ByVal Title As String = "", Optional ByVal BuyNowURL As String = "", Optional ByVal Icon As Drawing.Image = Nothing, Optional ByVal HideAdvancedOptions As Boolean = False) As Windows.Forms.DialogResult

        Dim f As New Form1

        If Title <> String.Empty Then
            f.Text = Title
        End If

        If BuyNowURL <> String.Empty Then
            f.BuyNowURL = BuyNowURL
        End If

        If Icon IsNot Nothing Then
            f.pbProductIcon.Image = Icon
        End If

        If HideAdvancedOptions Then
            f.gbAdvancedActivation.Visible = False
        End If

        f.Owner = Owner
        f.TLLInterface = Me
        f.RegistrationFormTranslations = RegistrationFormTranslations
        Return f.ShowDialog()

    End Function

    ''' <summary>
    ''' Unlike the other requests, this one sends no APIKEY line. Empty name, surname or email
    ''' values are still sent as empty fields.
    ''' </summary>
    Public Function ActivateSerial(ByVal serial As String, Optional ByVal name As String = "", Optional ByVal surname As String = "", Optional ByVal email As String = "") As String

        Dim Request As String = "ACTIVATE KEY" + vbNewLine + "HARDWAREID: " + HWID(False) + vbNewLine + "LICENSEKEY: " + serial + vbNewLine + "NAME: " + name + vbNewLine + "SURNAME: " + surname + vbNewLine + "EMAIL: " + email
        Dim resp As String = HttpHelper.GetHttpResponse(_initChunk.APIURL, Request, "ERROR")

        If Register(resp) = "Зарегистрировано" Then
            Return "Зарегистрировано"
        Else
            Return resp
        End If
    End Function

    ''' <summary>
    ''' The reply itself must equal the success marker; it is not passed to Register. The local
    ''' license is deleted only in that case.
    ''' </summary>
    Public Function DeactivateLicense() As String

        Dim Request As String = "DEACTIVATE" + vbNewLine + "HARDWAREID: " + HWID(False) + vbNewLine + "APIKEY: " + CStr(_initChunk.ProductID)
        Dim resp As String = HttpHelper.GetHttpResponse(_initChunk.APIURL, Request, "ERROR")
        If resp = "Зарегистрировано" Then
            Me.DeleteLicenseInRegistry()
            Return "Зарегистрировано"
        Else
            Return resp
        End If
    End Function

    ''' <summary>
    ''' Returns True both when the reply starts with "ERROR" and for any reply not listed below.
    ''' Only REVOKED, UNKNOWN and "LICENSEKEY PROVIDED" delete the stored license and return False.
    ''' </summary>
    Public Function OnlineRevocationCheck() As Boolean
        Dim Request As String = "INFO" + vbNewLine + "HARDWAREID: " + HWID(False) + vbNewLine + "APIKEY: " + CStr(_initChunk.ProductID)
        Dim resp As String = HttpHelper.GetHttpResponse(_initChunk.APIURL, Request, "ERROR")
        If resp.StartsWith("ERROR") = True Then
            Return True
        Else
            If resp = "REVOKED" Or resp = "UNKNOWN" Or resp = "LICENSEKEY PROVIDED" Then
                Me.DeleteLicenseInRegistry()
                Return False
            End If
        End If
        Return True
    End Function


    Public Sub AsyncSendUsageInfo(Optional ByVal strUsageStatus As String = "")
        Dim th As Thread = New Thread(AddressOf ThreadingMethod_SendUsageInfo)
        th.TrySetApartmentState(ApartmentState.STA)
        ' The status string travels as the thread's start parameter; the server's reply is
        ' ignored.
        th.Start(strUsageStatus)
    End Sub
    Private Sub ThreadingMethod_SendUsageInfo(ByVal UsageStatusMessage As Object)
        Dim strUsageStatus As String = CStr(UsageStatusMessage)
        Dim strLicenseType As String = GetCurrentLicenseType()


        ' GetEntryAssembly can return Nothing when the process was started by unmanaged code. The
        ' resulting exception is swallowed, so "x.x.x.x" is sent instead.
        Dim versionInfo As String = "x.x.x.x"
        Try
            versionInfo = System.Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString()
        Catch ex As Exception
        End Try

        ' The caller's status text is appended unchanged as the final part and may itself contain
        ' several lines.
        Dim Request As String = "USAGESTATUS" & vbNewLine & _
           "HARDWAREID: " & Me.HWID(False) & vbNewLine & _
           "APIKEY: " & CStr(Me._initChunk.ProductID) & vbNewLine & _
           "LICENSETYPE: " & strLicenseType & vbNewLine & _
           "VERSION: " & versionInfo & vbNewLine & _
           strUsageStatus

        HttpHelper.GetHttpResponse(Me._initChunk.APIURL, Request, "ERROR")
    End Sub
    ''' <summary>
    ''' Reflects whatever license the last verification stored in _myLicense.
    ''' </summary>
    Private Function GetCurrentLicenseType() As String
        If Me.MyLicense Is Nothing Then
            Return "none"
        Else
            If Me.MyLicense.IsDemo = True Then
                Return "trial"
            Else
                Return "commercial"
            End If
        End If
    End Function

    Public Function DeleteLicenseInRegistry() As Boolean
        Try
            ' Only the exact scope "HKEY_LOCAL_MACHINE" selects LocalMachine; any other scope uses
            ' CurrentUser.
            Dim hive As Microsoft.Win32.RegistryKey = If(_initChunk.RegistryScope = "HKEY_LOCAL_MACHINE", Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)

            ' Substring(1) drops the leading backslash that LicenseRegistryFullPath relies on. A
            ' missing key makes regKey Nothing, and a missing value makes DeleteValue throw; both
            ' end in False with _myLicense unchanged.
            Using regKey As Microsoft.Win32.RegistryKey = hive.OpenSubKey(_initChunk.RegistryKey.Substring(1), True)
                regKey.DeleteValue(_initChunk.RegistryValueName)
            End Using
            ' The cached license is cleared only after the deletion succeeds, so
            ' GetCurrentLicenseType then reports "none".
            _myLicense = Nothing
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
