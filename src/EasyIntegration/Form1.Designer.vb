Imports System.Drawing
Imports System.Windows.Forms

Namespace EasyIntegration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pbProductIcon = New PictureBox()
        Me.lblHeader = New Label()
        Me.lblLicenseKey = New Label()
        Me.txtLicenseKey = New TextBox()
        Me.btnSelectFile = New Button()
        Me.gbAdvancedActivation = New GroupBox()
        Me.lblName = New Label()
        Me.txtName = New TextBox()
        Me.lblSurname = New Label()
        Me.txtSurname = New TextBox()
        Me.lblEmail = New Label()
        Me.txtEmail = New TextBox()
        Me.lblProductKey = New Label()
        Me.txtProductKey = New TextBox()
        Me.btnActivate = New Button()
        Me.lblError = New Label()
        Me.btnBuy = New Button()
        Me.btnOK = New Button()
        Me.btnCancel = New Button()
        Me.ofdLicenseFile = New OpenFileDialog()
        CType(Me.pbProductIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbAdvancedActivation.SuspendLayout()
        Me.SuspendLayout()
        Me.pbProductIcon.Location = New Point(12, 12)
        Me.pbProductIcon.Name = "pbProductIcon"
        Me.pbProductIcon.Size = New Size(48, 48)
        Me.pbProductIcon.SizeMode = PictureBoxSizeMode.Zoom
        Me.lblHeader.Font = New Font(Me.Font.FontFamily, 11.0!, FontStyle.Bold)
        Me.lblHeader.Location = New Point(72, 12)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New Size(476, 48)
        Me.lblHeader.TextAlign = ContentAlignment.MiddleLeft
        Me.lblLicenseKey.AutoSize = True
        Me.lblLicenseKey.Location = New Point(12, 72)
        Me.lblLicenseKey.Name = "lblLicenseKey"
        Me.txtLicenseKey.Location = New Point(12, 92)
        Me.txtLicenseKey.Multiline = True
        Me.txtLicenseKey.Name = "txtLicenseKey"
        Me.txtLicenseKey.ScrollBars = ScrollBars.Vertical
        Me.txtLicenseKey.Size = New Size(536, 60)
        Me.btnSelectFile.Location = New Point(12, 158)
        Me.btnSelectFile.Name = "btnSelectFile"
        Me.btnSelectFile.Size = New Size(260, 27)
        Me.gbAdvancedActivation.Controls.Add(Me.lblName)
        Me.gbAdvancedActivation.Controls.Add(Me.txtName)
        Me.gbAdvancedActivation.Controls.Add(Me.lblSurname)
        Me.gbAdvancedActivation.Controls.Add(Me.txtSurname)
        Me.gbAdvancedActivation.Controls.Add(Me.lblEmail)
        Me.gbAdvancedActivation.Controls.Add(Me.txtEmail)
        Me.gbAdvancedActivation.Controls.Add(Me.lblProductKey)
        Me.gbAdvancedActivation.Controls.Add(Me.txtProductKey)
        Me.gbAdvancedActivation.Controls.Add(Me.btnActivate)
        Me.gbAdvancedActivation.Location = New Point(12, 196)
        Me.gbAdvancedActivation.Name = "gbAdvancedActivation"
        Me.gbAdvancedActivation.Size = New Size(536, 172)
        Me.lblName.AutoSize = True
        Me.lblName.Location = New Point(10, 26)
        Me.lblName.Name = "lblName"
        Me.txtName.Location = New Point(230, 22)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New Size(296, 20)
        Me.lblSurname.AutoSize = True
        Me.lblSurname.Location = New Point(10, 54)
        Me.lblSurname.Name = "lblSurname"
        Me.txtSurname.Location = New Point(230, 50)
        Me.txtSurname.Name = "txtSurname"
        Me.txtSurname.Size = New Size(296, 20)
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Location = New Point(10, 82)
        Me.lblEmail.Name = "lblEmail"
        Me.txtEmail.Location = New Point(230, 78)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New Size(296, 20)
        Me.lblProductKey.AutoSize = True
        Me.lblProductKey.Location = New Point(10, 110)
        Me.lblProductKey.Name = "lblProductKey"
        Me.txtProductKey.Location = New Point(230, 106)
        Me.txtProductKey.Name = "txtProductKey"
        Me.txtProductKey.Size = New Size(296, 20)
        Me.btnActivate.Location = New Point(230, 136)
        Me.btnActivate.Name = "btnActivate"
        Me.btnActivate.Size = New Size(296, 27)
        Me.lblError.ForeColor = Color.Red
        Me.lblError.Location = New Point(12, 374)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New Size(536, 20)
        Me.btnBuy.Location = New Point(12, 402)
        Me.btnBuy.Name = "btnBuy"
        Me.btnBuy.Size = New Size(160, 27)
        Me.btnOK.Location = New Point(316, 402)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New Size(112, 27)
        Me.btnCancel.DialogResult = DialogResult.Cancel
        Me.btnCancel.Location = New Point(436, 402)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New Size(112, 27)
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(560, 441)
        Me.Controls.Add(Me.pbProductIcon)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.lblLicenseKey)
        Me.Controls.Add(Me.txtLicenseKey)
        Me.Controls.Add(Me.btnSelectFile)
        Me.Controls.Add(Me.gbAdvancedActivation)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.btnBuy)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = FormStartPosition.CenterParent
        CType(Me.pbProductIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbAdvancedActivation.ResumeLayout(False)
        Me.gbAdvancedActivation.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pbProductIcon As PictureBox
    Friend WithEvents lblHeader As Label
    Friend WithEvents lblLicenseKey As Label
    Friend WithEvents txtLicenseKey As TextBox
    Friend WithEvents btnSelectFile As Button
    Friend WithEvents gbAdvancedActivation As GroupBox
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblSurname As Label
    Friend WithEvents txtSurname As TextBox
    Friend WithEvents lblEmail As Label
    Friend WithEvents txtEmail As TextBox
    Friend WithEvents lblProductKey As Label
    Friend WithEvents txtProductKey As TextBox
    Friend WithEvents btnActivate As Button
    Friend WithEvents lblError As Label
    Friend WithEvents btnBuy As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents ofdLicenseFile As OpenFileDialog
End Class
End Namespace
