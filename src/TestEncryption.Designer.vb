<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestEncryption
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel2 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents pbEncrypt As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents pbDecrypt As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents txtData As System.Windows.Forms.TextBox
    Friend WithEvents txtEncrypted As System.Windows.Forms.TextBox
    Friend WithEvents txtDecrypted As System.Windows.Forms.TextBox
    Friend WithEvents SwLabel3 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel4 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel5 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel6 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel7 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel8 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents cmbAlgorithm As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEncoding As System.Windows.Forms.ComboBox
    Friend WithEvents txtPadding As System.Windows.Forms.TextBox
    Friend WithEvents cmbKeyLength As System.Windows.Forms.ComboBox
    Friend WithEvents txtIvValue As System.Windows.Forms.TextBox
    Friend WithEvents SwLabel9 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmbCipher As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtData = New System.Windows.Forms.TextBox
        Me.lblFrom = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtEncrypted = New System.Windows.Forms.TextBox
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtDecrypted = New System.Windows.Forms.TextBox
        Me.pbEncrypt = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pbDecrypt = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel4 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel5 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel6 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel7 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel8 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cmbAlgorithm = New System.Windows.Forms.ComboBox
        Me.cmbCipher = New System.Windows.Forms.ComboBox
        Me.cmbEncoding = New System.Windows.Forms.ComboBox
        Me.txtPadding = New System.Windows.Forms.TextBox
        Me.cmbKeyLength = New System.Windows.Forms.ComboBox
        Me.txtIvValue = New System.Windows.Forms.TextBox
        Me.SwLabel9 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbDecrypt)
        Me.pnlStandard.Controls.Add(Me.pbEncrypt)
        Me.pnlStandard.Name = "pnlStandard"
        Me.pnlStandard.Size = New System.Drawing.Size(80, 376)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbEncrypt, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbDecrypt, 0)
        '
        'swButtonClose
        '
        Me.swButtonClose.Name = "swButtonClose"
        '
        'txtData
        '
        Me.txtData.Location = New System.Drawing.Point(88, 192)
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(408, 24)
        Me.txtData.TabIndex = 6
        Me.txtData.Text = ""
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Location = New System.Drawing.Point(88, 160)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(64, 24)
        Me.lblFrom.TabIndex = 74
        Me.lblFrom.Text = "Data:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(88, 224)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel1.TabIndex = 76
        Me.SwLabel1.Text = "Encrypted:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtEncrypted
        '
        Me.txtEncrypted.Location = New System.Drawing.Point(88, 256)
        Me.txtEncrypted.Name = "txtEncrypted"
        Me.txtEncrypted.Size = New System.Drawing.Size(408, 24)
        Me.txtEncrypted.TabIndex = 75
        Me.txtEncrypted.Text = ""
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(88, 288)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel2.TabIndex = 78
        Me.SwLabel2.Text = "Decrypted:"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDecrypted
        '
        Me.txtDecrypted.Location = New System.Drawing.Point(88, 320)
        Me.txtDecrypted.Name = "txtDecrypted"
        Me.txtDecrypted.Size = New System.Drawing.Size(408, 24)
        Me.txtDecrypted.TabIndex = 77
        Me.txtDecrypted.Text = ""
        '
        'pbEncrypt
        '
        Me.pbEncrypt.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbEncrypt.Location = New System.Drawing.Point(8, 88)
        Me.pbEncrypt.Name = "pbEncrypt"
        Me.pbEncrypt.TabIndex = 15
        Me.pbEncrypt.Text = "Encrypt"
        '
        'pbDecrypt
        '
        Me.pbDecrypt.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbDecrypt.Location = New System.Drawing.Point(8, 168)
        Me.pbDecrypt.Name = "pbDecrypt"
        Me.pbDecrypt.TabIndex = 16
        Me.pbDecrypt.Text = "Decrypt"
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Location = New System.Drawing.Point(88, 8)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel3.TabIndex = 80
        Me.SwLabel3.Text = "Algorithm:"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel4
        '
        Me.SwLabel4.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel4.Location = New System.Drawing.Point(280, 8)
        Me.SwLabel4.Name = "SwLabel4"
        Me.SwLabel4.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel4.TabIndex = 81
        Me.SwLabel4.Text = "Cipher:"
        Me.SwLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel5
        '
        Me.SwLabel5.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel5.Location = New System.Drawing.Point(280, 40)
        Me.SwLabel5.Name = "SwLabel5"
        Me.SwLabel5.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel5.TabIndex = 83
        Me.SwLabel5.Text = "Padding:"
        Me.SwLabel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel6
        '
        Me.SwLabel6.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel6.Location = New System.Drawing.Point(88, 40)
        Me.SwLabel6.Name = "SwLabel6"
        Me.SwLabel6.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel6.TabIndex = 82
        Me.SwLabel6.Text = "Encoding:"
        Me.SwLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel7
        '
        Me.SwLabel7.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel7.Location = New System.Drawing.Point(280, 72)
        Me.SwLabel7.Name = "SwLabel7"
        Me.SwLabel7.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel7.TabIndex = 85
        Me.SwLabel7.Text = "IV Value:"
        Me.SwLabel7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel8
        '
        Me.SwLabel8.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel8.Location = New System.Drawing.Point(88, 72)
        Me.SwLabel8.Name = "SwLabel8"
        Me.SwLabel8.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel8.TabIndex = 84
        Me.SwLabel8.Text = "Keylength:"
        Me.SwLabel8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbAlgorithm
        '
        Me.cmbAlgorithm.Items.AddRange(New Object() {"aes"})
        Me.cmbAlgorithm.Location = New System.Drawing.Point(168, 8)
        Me.cmbAlgorithm.Name = "cmbAlgorithm"
        Me.cmbAlgorithm.Size = New System.Drawing.Size(72, 26)
        Me.cmbAlgorithm.TabIndex = 86
        '
        'cmbCipher
        '
        Me.cmbCipher.Items.AddRange(New Object() {"ecb", "cbc"})
        Me.cmbCipher.Location = New System.Drawing.Point(360, 8)
        Me.cmbCipher.Name = "cmbCipher"
        Me.cmbCipher.Size = New System.Drawing.Size(72, 26)
        Me.cmbCipher.TabIndex = 87
        '
        'cmbEncoding
        '
        Me.cmbEncoding.Items.AddRange(New Object() {"base64", "hex"})
        Me.cmbEncoding.Location = New System.Drawing.Point(168, 40)
        Me.cmbEncoding.Name = "cmbEncoding"
        Me.cmbEncoding.Size = New System.Drawing.Size(72, 26)
        Me.cmbEncoding.TabIndex = 88
        '
        'txtPadding
        '
        Me.txtPadding.Location = New System.Drawing.Point(360, 40)
        Me.txtPadding.Name = "txtPadding"
        Me.txtPadding.Size = New System.Drawing.Size(44, 24)
        Me.txtPadding.TabIndex = 89
        Me.txtPadding.Text = ""
        '
        'cmbKeyLength
        '
        Me.cmbKeyLength.Items.AddRange(New Object() {"128", "192", "256"})
        Me.cmbKeyLength.Location = New System.Drawing.Point(168, 72)
        Me.cmbKeyLength.Name = "cmbKeyLength"
        Me.cmbKeyLength.Size = New System.Drawing.Size(72, 26)
        Me.cmbKeyLength.TabIndex = 90
        '
        'txtIvValue
        '
        Me.txtIvValue.Location = New System.Drawing.Point(360, 72)
        Me.txtIvValue.Name = "txtIvValue"
        Me.txtIvValue.Size = New System.Drawing.Size(44, 24)
        Me.txtIvValue.TabIndex = 91
        Me.txtIvValue.Text = ""
        '
        'SwLabel9
        '
        Me.SwLabel9.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel9.Location = New System.Drawing.Point(88, 104)
        Me.SwLabel9.Name = "SwLabel9"
        Me.SwLabel9.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel9.TabIndex = 93
        Me.SwLabel9.Text = "Password:"
        Me.SwLabel9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(168, 104)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(328, 24)
        Me.txtPassword.TabIndex = 92
        Me.txtPassword.Text = ""
        '
        'TestEncryption
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(512, 376)
        Me.Controls.Add(Me.SwLabel9)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtIvValue)
        Me.Controls.Add(Me.cmbKeyLength)
        Me.Controls.Add(Me.txtPadding)
        Me.Controls.Add(Me.cmbEncoding)
        Me.Controls.Add(Me.cmbCipher)
        Me.Controls.Add(Me.cmbAlgorithm)
        Me.Controls.Add(Me.SwLabel7)
        Me.Controls.Add(Me.SwLabel8)
        Me.Controls.Add(Me.SwLabel5)
        Me.Controls.Add(Me.SwLabel6)
        Me.Controls.Add(Me.SwLabel4)
        Me.Controls.Add(Me.SwLabel3)
        Me.Controls.Add(Me.SwLabel2)
        Me.Controls.Add(Me.txtDecrypted)
        Me.Controls.Add(Me.SwLabel1)
        Me.Controls.Add(Me.txtEncrypted)
        Me.Controls.Add(Me.lblFrom)
        Me.Controls.Add(Me.txtData)
        Me.Name = "TestEncryption"
        Me.Text = "Form1"
        Me.Controls.SetChildIndex(Me.txtData, 0)
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.lblFrom, 0)
        Me.Controls.SetChildIndex(Me.txtEncrypted, 0)
        Me.Controls.SetChildIndex(Me.SwLabel1, 0)
        Me.Controls.SetChildIndex(Me.txtDecrypted, 0)
        Me.Controls.SetChildIndex(Me.SwLabel2, 0)
        Me.Controls.SetChildIndex(Me.SwLabel3, 0)
        Me.Controls.SetChildIndex(Me.SwLabel4, 0)
        Me.Controls.SetChildIndex(Me.SwLabel6, 0)
        Me.Controls.SetChildIndex(Me.SwLabel5, 0)
        Me.Controls.SetChildIndex(Me.SwLabel8, 0)
        Me.Controls.SetChildIndex(Me.SwLabel7, 0)
        Me.Controls.SetChildIndex(Me.cmbAlgorithm, 0)
        Me.Controls.SetChildIndex(Me.cmbCipher, 0)
        Me.Controls.SetChildIndex(Me.cmbEncoding, 0)
        Me.Controls.SetChildIndex(Me.txtPadding, 0)
        Me.Controls.SetChildIndex(Me.cmbKeyLength, 0)
        Me.Controls.SetChildIndex(Me.txtIvValue, 0)
        Me.Controls.SetChildIndex(Me.txtPassword, 0)
        Me.Controls.SetChildIndex(Me.SwLabel9, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
