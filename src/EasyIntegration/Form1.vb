' Registration dialog that lets the user enter a licence key or pick a licence file, or activate
' online with a product key plus name, surname and e-mail. The caller must set TLLInterface and
' RegistrationFormTranslations before the form loads; BuyNowURL is optional. Both paths pass the
' string that TLLInterface returns to CloseWhenRegistered. That method closes the form with
' DialogResult.OK only on the registered text, and otherwise shows the string as the error.
Imports System.Windows.Forms

Namespace EasyIntegration
Public Class Form1

    Public Property BuyNowURL As String = String.Empty
    Public Property TLLInterface As TLLInterface
    Public Property RegistrationFormTranslations As List(Of String) = New List(Of String)()

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim t As List(Of String) = RegistrationFormTranslations
        ' Translations are read by position, so the list needs at least 16 entries; a shorter list
        ' throws when the form loads.
        lblHeader.Text = t(0)
        lblLicenseKey.Text = t(1)
        btnSelectFile.Text = t(2)
        ofdLicenseFile.Title = t(3)
        lblName.Text = t(4)
        lblSurname.Text = t(5)
        lblEmail.Text = t(6)
        lblProductKey.Text = t(7)
        lblError.Text = t(8)
        lblError.Visible = False
        btnActivate.Text = t(11)
        btnBuy.Text = t(12)
        ' The buy button appears only when a BuyNowURL was given.
        btnBuy.Visible = BuyNowURL <> String.Empty
        btnOK.Text = t(13)
        btnCancel.Text = t(14)
        gbAdvancedActivation.Text = t(15)
    End Sub

    Private Sub btnSelectFile_Click(sender As Object, e As EventArgs) Handles btnSelectFile.Click
        ' Only the chosen file's path goes into the key box, because Register takes a file path as
        ' well as a licence string.
        If ofdLicenseFile.ShowDialog(Me) = DialogResult.OK Then txtLicenseKey.Text = ofdLicenseFile.FileName
    End Sub

    Private Sub btnActivate_Click(sender As Object, e As EventArgs) Handles btnActivate.Click
        CloseWhenRegistered(TLLInterface.ActivateSerial(txtProductKey.Text, txtName.Text, txtSurname.Text, txtEmail.Text))
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        CloseWhenRegistered(TLLInterface.Register(txtLicenseKey.Text))
    End Sub

    Private Sub btnBuy_Click(sender As Object, e As EventArgs) Handles btnBuy.Click
        Process.Start(BuyNowURL)
    End Sub

    Private Sub CloseWhenRegistered(ByVal result As String)
        ' Any other text, whether a verification message or a server reply, is shown as the error
        ' and the dialog stays open for another try.
        If result = "Зарегистрировано" Then
            DialogResult = DialogResult.OK
            Close()
        Else
            lblError.Text = result
            lblError.Visible = True
        End If
    End Sub
End Class
End Namespace
