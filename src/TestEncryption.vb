' A form for trying EncryptionAES by hand: Encrypt turns the text in txtData into txtEncrypted,
' and Decrypt turns txtEncrypted into txtDecrypted.
Imports melralin.solutions.globals.swglobals

Public Class TestEncryption
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Windows Form Designer generated code "

#End Region

    Private Sub pbEncrypt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbEncrypt.Click
        txtEncrypted.Text = EncryptionAES(txtData.Text, 1)
    End Sub

    Private Sub pbDecrypt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbDecrypt.Click
        ' This reads txtEncrypted and passes mode 2, where the encrypt button passes 1.
        txtDecrypted.Text = EncryptionAES(txtEncrypted.Text, 2)
    End Sub

End Class
