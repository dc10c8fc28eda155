' Drives the registration dialog in-process through its buttons. ShowAnd starts a Windows Forms
' timer before opening the dialog. Ticks handled while the dialog is open find the Form1 instance
' and run the test's action on it. That action's button clicks close the dialog, which returns
' ShowRegistrationForm's result.
Imports System.Windows.Forms
Imports JalteVex.EasyIntegration
Imports Xunit

Public Class DialogTests
    Inherits RegistryTest

    ''' <summary>Shows the dialog as a host does, runs act on it once it is open, returns its result.</summary>
    Private Shared Function ShowAnd(ByVal t As TLLInterface, ByVal act As Action(Of Form)) As DialogResult
        Dim timer As New Timer() With {.Interval = 100}
        AddHandler timer.Tick, Sub()
            Dim f As Form = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
            If f Is Nothing Then Return
            ' Stopping first makes the action run once, even if it keeps the dialog busy past one
            ' interval.
            timer.Stop()
            act(f)
        End Sub
        timer.Start()
        Return t.ShowRegistrationForm(Nothing, "Test")
    End Function

    Private Shared Function Find(ByVal f As Form, ByVal name As String) As Control
        ' Searches nested containers too, such as the group box; an unknown name throws.
        Return f.Controls.Find(name, True)(0)
    End Function

    <Fact> Sub OkRegistersLicenceAndCloses()
        Dim t As New TLLInterface(Chunk("Dialog"))
        Dim licence As String = Sign(New License())
        Assert.Equal(DialogResult.OK, ShowAnd(t, Sub(f)
            Find(f, "txtLicenseKey").Text = licence
            CType(Find(f, "btnOK"), Button).PerformClick()
        End Sub))
        ' The dialog's Register call stored the licence, so a fresh validity check passes.
        Assert.True(t.IsLicenseValid())
    End Sub

    <Fact> Sub EmptyOkShowsRefusalAndStaysOpen()
        Dim seen As String = Nothing
        Assert.Equal(DialogResult.Cancel, ShowAnd(New TLLInterface(Chunk("DialogEmpty")), Sub(f)
            CType(Find(f, "btnOK"), Button).PerformClick()
            ' Captured while the dialog is still open, before Cancel closes it.
            seen = String.Join("|", Find(f, "lblError").Visible, Find(f, "lblError").Text, f.Visible,
                Find(f, "btnOK").Text, Find(f, "btnCancel").Text, Find(f, "gbAdvancedActivation").Text)
            CType(Find(f, "btnCancel"), Button).PerformClick()
        End Sub))
        ' An empty key is refused with the format message and the form stays visible. The button
        ' and group texts show the translations the dialog was given.
        Assert.Equal("True|Неверный формат лицензии|True|Aceptar|Cancelar|Opciones avanzadas", seen)
    End Sub
End Class
