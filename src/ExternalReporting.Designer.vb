<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExternalReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If

        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExternalReporting))
        Me.lblFacility = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtFile = New Melralin.Solutions.swWindowControls.swTextBox
        Me.rbFTP = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.lblFile = New Melralin.Solutions.swWindowControls.swLabel
        Me.rbEmail = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.lblTransferMethod = New Melralin.Solutions.swWindowControls.swLabel
        Me.btnSend = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.cmbFacility = New Melralin.Solutions.swWindowControls.swComboBox
        Me.btnBrowse = New Melralin.Solutions.swWindowControls.swFileOpen
        Me.txtFTPPort = New Melralin.Solutions.swWindowControls.swTextBox
        Me.cbFTPSecure = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbFTPAnonymous = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.txtFTPHost = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lblHostName = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtFTPUser = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtFTPPassword = New Melralin.Solutions.swWindowControls.swTextBox
        Me.cbFTPPassive = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.lblUserName = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblPassword = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblPort = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwGroupBoxFTP = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.txtPrefix = New Melralin.Solutions.swWindowControls.swTextBox
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.rbFTPImplicit = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbFTPExplicit = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.txtPath = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lblPath = New Melralin.Solutions.swWindowControls.swLabel
        Me.swGroupBoxEmail = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.cmbCC = New Melralin.Solutions.swWindowControls.swComboBox
        Me.cmbContacts = New Melralin.Solutions.swWindowControls.swComboBox
        Me.lblEmailAttachments = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblBody = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtEMBody = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtEMCC = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lblCC = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtEMSubject = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtEMTo = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lblSubject = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwGroupBoxAdvEM = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.cbEMAuthenticate = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cbEMSecure = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.rbEMImplicit = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbEMExplicit = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.txtEMServer = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lblEMHost = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtEMPort = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lblEMPort = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblEMPassword = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblEMUser = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtEMUser = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtEMPassword = New Melralin.Solutions.swWindowControls.swTextBox
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SwGroupBoxFTP.SuspendLayout()
        Me.swGroupBoxEmail.SuspendLayout()
        Me.SwGroupBoxAdvEM.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.btnSend)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 604)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnSend, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        '
        'lblFacility
        '
        Me.lblFacility.BackColor = System.Drawing.Color.Transparent
        Me.lblFacility.Location = New System.Drawing.Point(96, 8)
        Me.lblFacility.Name = "lblFacility"
        Me.lblFacility.Size = New System.Drawing.Size(88, 24)
        Me.lblFacility.TabIndex = 7
        Me.lblFacility.Text = "Facility:"
        Me.lblFacility.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFacility.ZControlId = 0
        '
        'txtFile
        '
        Me.txtFile.EnableSpellChecking = False
        Me.txtFile.Location = New System.Drawing.Point(208, 48)
        Me.txtFile.MaxLength = 120
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(560, 24)
        Me.txtFile.TabIndex = 8
        Me.txtFile.Z_Val_FieldReference = Nothing
        Me.txtFile.Z_Val_MaskEdit = ""
        Me.txtFile.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtFile.Z_Val_Required = False
        Me.txtFile.Z_Val_ShowErrorIcon = False
        Me.txtFile.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtFile.Z_Val_ValidText = Nothing
        Me.txtFile.ZColumnName = ""
        Me.txtFile.ZControlId = 1
        Me.txtFile.ZDataType = Nothing
        Me.txtFile.ZIsKey = False
        Me.txtFile.ZNotesMiscKey = False
        Me.txtFile.ZScreenPartId = 0
        Me.txtFile.ZTableName = Nothing
        '
        'rbFTP
        '
        Me.rbFTP.BackColor = System.Drawing.Color.Transparent
        Me.rbFTP.Location = New System.Drawing.Point(256, 88)
        Me.rbFTP.Name = "rbFTP"
        Me.rbFTP.Size = New System.Drawing.Size(88, 32)
        Me.rbFTP.TabIndex = 9
        Me.rbFTP.Text = "FTP"
        Me.rbFTP.UseVisualStyleBackColor = False
        Me.rbFTP.ZCheckedColor = 0
        Me.rbFTP.ZColumnName = "sex"
        Me.rbFTP.ZControlId = 0
        Me.rbFTP.ZDatabaseValue = "Female"
        Me.rbFTP.ZFamily = 1
        Me.rbFTP.ZIsKey = False
        Me.rbFTP.ZSaveValue = ""
        Me.rbFTP.ZTableName = Nothing
        '
        'lblFile
        '
        Me.lblFile.BackColor = System.Drawing.Color.Transparent
        Me.lblFile.Location = New System.Drawing.Point(96, 48)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(80, 24)
        Me.lblFile.TabIndex = 10
        Me.lblFile.Text = "File:"
        Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFile.ZControlId = 0
        '
        'rbEmail
        '
        Me.rbEmail.BackColor = System.Drawing.Color.Transparent
        Me.rbEmail.Location = New System.Drawing.Point(376, 88)
        Me.rbEmail.Name = "rbEmail"
        Me.rbEmail.Size = New System.Drawing.Size(88, 32)
        Me.rbEmail.TabIndex = 12
        Me.rbEmail.Text = "E-Mail"
        Me.rbEmail.UseVisualStyleBackColor = False
        Me.rbEmail.ZCheckedColor = 0
        Me.rbEmail.ZColumnName = "sex"
        Me.rbEmail.ZControlId = 0
        Me.rbEmail.ZDatabaseValue = "Female"
        Me.rbEmail.ZFamily = 1
        Me.rbEmail.ZIsKey = False
        Me.rbEmail.ZSaveValue = ""
        Me.rbEmail.ZTableName = Nothing
        '
        'lblTransferMethod
        '
        Me.lblTransferMethod.BackColor = System.Drawing.Color.Transparent
        Me.lblTransferMethod.Location = New System.Drawing.Point(96, 88)
        Me.lblTransferMethod.Name = "lblTransferMethod"
        Me.lblTransferMethod.Size = New System.Drawing.Size(152, 31)
        Me.lblTransferMethod.TabIndex = 13
        Me.lblTransferMethod.Text = "Transfer Method:"
        Me.lblTransferMethod.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTransferMethod.ZControlId = 0
        '
        'btnSend
        '
        Me.btnSend.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSend.Location = New System.Drawing.Point(8, 152)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(64, 64)
        Me.btnSend.TabIndex = 15
        Me.btnSend.Text = "Upload File"
        Me.btnSend.ZControlId = 0
        '
        'cmbFacility
        '
        Me.cmbFacility.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFacility.Location = New System.Drawing.Point(208, 8)
        Me.cmbFacility.Name = "cmbFacility"
        Me.cmbFacility.Size = New System.Drawing.Size(384, 26)
        Me.cmbFacility.TabIndex = 31
        Me.cmbFacility.ZColumnName = "facility_id"
        Me.cmbFacility.ZComboBoxId = 37
        Me.cmbFacility.ZControlId = 0
        Me.cmbFacility.ZDataType = "Number"
        Me.cmbFacility.ZIsKey = False
        Me.cmbFacility.ZTableName = ""
        '
        'btnBrowse
        '
        Me.btnBrowse.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.btnBrowse.Location = New System.Drawing.Point(768, 48)
        Me.btnBrowse.MyFieldToUpdate = Me.txtFile
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(32, 25)
        Me.btnBrowse.TabIndex = 32
        Me.btnBrowse.ZFolderOnly = False
        '
        'txtFTPPort
        '
        Me.txtFTPPort.EnableSpellChecking = False
        Me.txtFTPPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFTPPort.Location = New System.Drawing.Point(360, 13)
        Me.txtFTPPort.MaxLength = 30
        Me.txtFTPPort.Name = "txtFTPPort"
        Me.txtFTPPort.Size = New System.Drawing.Size(48, 24)
        Me.txtFTPPort.TabIndex = 16
        Me.txtFTPPort.Text = "21"
        Me.txtFTPPort.Z_Val_FieldReference = Nothing
        Me.txtFTPPort.Z_Val_MaskEdit = ""
        Me.txtFTPPort.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtFTPPort.Z_Val_Required = False
        Me.txtFTPPort.Z_Val_ShowErrorIcon = False
        Me.txtFTPPort.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtFTPPort.Z_Val_ValidText = ""
        Me.txtFTPPort.ZColumnName = ""
        Me.txtFTPPort.ZControlId = 1
        Me.txtFTPPort.ZDataType = Nothing
        Me.txtFTPPort.ZIsKey = False
        Me.txtFTPPort.ZNotesMiscKey = False
        Me.txtFTPPort.ZScreenPartId = 0
        Me.txtFTPPort.ZTableName = Nothing
        '
        'cbFTPSecure
        '
        Me.cbFTPSecure.BackColor = System.Drawing.Color.Transparent
        Me.cbFTPSecure.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbFTPSecure.Location = New System.Drawing.Point(576, 5)
        Me.cbFTPSecure.Name = "cbFTPSecure"
        Me.cbFTPSecure.Size = New System.Drawing.Size(80, 24)
        Me.cbFTPSecure.TabIndex = 17
        Me.cbFTPSecure.Text = "Secure"
        Me.cbFTPSecure.UseVisualStyleBackColor = False
        Me.cbFTPSecure.ZCheckedColor = 0
        Me.cbFTPSecure.ZColumnName = ""
        Me.cbFTPSecure.ZControlId = 0
        Me.cbFTPSecure.ZDatabaseValue = Nothing
        Me.cbFTPSecure.ZIsKey = False
        Me.cbFTPSecure.ZSaveValue = "Y"
        Me.cbFTPSecure.ZTableName = Nothing
        '
        'cbFTPAnonymous
        '
        Me.cbFTPAnonymous.BackColor = System.Drawing.Color.Transparent
        Me.cbFTPAnonymous.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbFTPAnonymous.Location = New System.Drawing.Point(440, 5)
        Me.cbFTPAnonymous.Name = "cbFTPAnonymous"
        Me.cbFTPAnonymous.Size = New System.Drawing.Size(112, 24)
        Me.cbFTPAnonymous.TabIndex = 18
        Me.cbFTPAnonymous.Text = "Anonymous"
        Me.cbFTPAnonymous.UseVisualStyleBackColor = False
        Me.cbFTPAnonymous.ZCheckedColor = 0
        Me.cbFTPAnonymous.ZColumnName = ""
        Me.cbFTPAnonymous.ZControlId = 0
        Me.cbFTPAnonymous.ZDatabaseValue = Nothing
        Me.cbFTPAnonymous.ZIsKey = False
        Me.cbFTPAnonymous.ZSaveValue = "Y"
        Me.cbFTPAnonymous.ZTableName = Nothing
        '
        'txtFTPHost
        '
        Me.txtFTPHost.EnableSpellChecking = False
        Me.txtFTPHost.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFTPHost.Location = New System.Drawing.Point(120, 13)
        Me.txtFTPHost.MaxLength = 30
        Me.txtFTPHost.Name = "txtFTPHost"
        Me.txtFTPHost.Size = New System.Drawing.Size(176, 24)
        Me.txtFTPHost.TabIndex = 9
        Me.txtFTPHost.Z_Val_FieldReference = Nothing
        Me.txtFTPHost.Z_Val_MaskEdit = ""
        Me.txtFTPHost.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtFTPHost.Z_Val_Required = False
        Me.txtFTPHost.Z_Val_ShowErrorIcon = False
        Me.txtFTPHost.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtFTPHost.Z_Val_ValidText = Nothing
        Me.txtFTPHost.ZColumnName = ""
        Me.txtFTPHost.ZControlId = 1
        Me.txtFTPHost.ZDataType = Nothing
        Me.txtFTPHost.ZIsKey = False
        Me.txtFTPHost.ZNotesMiscKey = False
        Me.txtFTPHost.ZScreenPartId = 0
        Me.txtFTPHost.ZTableName = Nothing
        '
        'lblHostName
        '
        Me.lblHostName.BackColor = System.Drawing.Color.Transparent
        Me.lblHostName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHostName.Location = New System.Drawing.Point(16, 13)
        Me.lblHostName.Name = "lblHostName"
        Me.lblHostName.Size = New System.Drawing.Size(88, 31)
        Me.lblHostName.TabIndex = 12
        Me.lblHostName.Text = "Host Name:"
        Me.lblHostName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblHostName.ZControlId = 0
        '
        'txtFTPUser
        '
        Me.txtFTPUser.EnableSpellChecking = False
        Me.txtFTPUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFTPUser.Location = New System.Drawing.Point(120, 45)
        Me.txtFTPUser.MaxLength = 30
        Me.txtFTPUser.Name = "txtFTPUser"
        Me.txtFTPUser.Size = New System.Drawing.Size(176, 24)
        Me.txtFTPUser.TabIndex = 10
        Me.txtFTPUser.Z_Val_FieldReference = Nothing
        Me.txtFTPUser.Z_Val_MaskEdit = ""
        Me.txtFTPUser.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtFTPUser.Z_Val_Required = False
        Me.txtFTPUser.Z_Val_ShowErrorIcon = False
        Me.txtFTPUser.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtFTPUser.Z_Val_ValidText = Nothing
        Me.txtFTPUser.ZColumnName = ""
        Me.txtFTPUser.ZControlId = 1
        Me.txtFTPUser.ZDataType = Nothing
        Me.txtFTPUser.ZIsKey = False
        Me.txtFTPUser.ZNotesMiscKey = False
        Me.txtFTPUser.ZScreenPartId = 0
        Me.txtFTPUser.ZTableName = Nothing
        '
        'txtFTPPassword
        '
        Me.txtFTPPassword.EnableSpellChecking = False
        Me.txtFTPPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFTPPassword.Location = New System.Drawing.Point(120, 77)
        Me.txtFTPPassword.MaxLength = 30
        Me.txtFTPPassword.Name = "txtFTPPassword"
        Me.txtFTPPassword.PasswordChar = "*"c
        Me.txtFTPPassword.Size = New System.Drawing.Size(176, 24)
        Me.txtFTPPassword.TabIndex = 11
        Me.txtFTPPassword.Z_Val_FieldReference = Nothing
        Me.txtFTPPassword.Z_Val_MaskEdit = ""
        Me.txtFTPPassword.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtFTPPassword.Z_Val_Required = False
        Me.txtFTPPassword.Z_Val_ShowErrorIcon = False
        Me.txtFTPPassword.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtFTPPassword.Z_Val_ValidText = Nothing
        Me.txtFTPPassword.ZColumnName = ""
        Me.txtFTPPassword.ZControlId = 1
        Me.txtFTPPassword.ZDataType = Nothing
        Me.txtFTPPassword.ZIsKey = False
        Me.txtFTPPassword.ZNotesMiscKey = False
        Me.txtFTPPassword.ZScreenPartId = 0
        Me.txtFTPPassword.ZTableName = Nothing
        '
        'cbFTPPassive
        '
        Me.cbFTPPassive.BackColor = System.Drawing.Color.Transparent
        Me.cbFTPPassive.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbFTPPassive.Location = New System.Drawing.Point(440, 29)
        Me.cbFTPPassive.Name = "cbFTPPassive"
        Me.cbFTPPassive.Size = New System.Drawing.Size(128, 24)
        Me.cbFTPPassive.TabIndex = 19
        Me.cbFTPPassive.Text = "Passive Mode"
        Me.cbFTPPassive.UseVisualStyleBackColor = False
        Me.cbFTPPassive.ZCheckedColor = 0
        Me.cbFTPPassive.ZColumnName = ""
        Me.cbFTPPassive.ZControlId = 0
        Me.cbFTPPassive.ZDatabaseValue = Nothing
        Me.cbFTPPassive.ZIsKey = False
        Me.cbFTPPassive.ZSaveValue = "Y"
        Me.cbFTPPassive.ZTableName = Nothing
        '
        'lblUserName
        '
        Me.lblUserName.BackColor = System.Drawing.Color.Transparent
        Me.lblUserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.Location = New System.Drawing.Point(16, 45)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(88, 31)
        Me.lblUserName.TabIndex = 13
        Me.lblUserName.Text = "User Name:"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUserName.ZControlId = 0
        '
        'lblPassword
        '
        Me.lblPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.Location = New System.Drawing.Point(16, 77)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(88, 31)
        Me.lblPassword.TabIndex = 14
        Me.lblPassword.Text = "Password:"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPassword.ZControlId = 0
        '
        'lblPort
        '
        Me.lblPort.BackColor = System.Drawing.Color.Transparent
        Me.lblPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPort.Location = New System.Drawing.Point(312, 13)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(40, 31)
        Me.lblPort.TabIndex = 15
        Me.lblPort.Text = "Port:"
        Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPort.ZControlId = 0
        '
        'SwGroupBoxFTP
        '
        Me.SwGroupBoxFTP.BackColor = System.Drawing.SystemColors.Control
        Me.SwGroupBoxFTP.Controls.Add(Me.txtPrefix)
        Me.SwGroupBoxFTP.Controls.Add(Me.SwLabel1)
        Me.SwGroupBoxFTP.Controls.Add(Me.txtFTPPort)
        Me.SwGroupBoxFTP.Controls.Add(Me.txtFTPUser)
        Me.SwGroupBoxFTP.Controls.Add(Me.txtFTPHost)
        Me.SwGroupBoxFTP.Controls.Add(Me.lblUserName)
        Me.SwGroupBoxFTP.Controls.Add(Me.lblHostName)
        Me.SwGroupBoxFTP.Controls.Add(Me.lblPort)
        Me.SwGroupBoxFTP.Controls.Add(Me.cbFTPSecure)
        Me.SwGroupBoxFTP.Controls.Add(Me.txtFTPPassword)
        Me.SwGroupBoxFTP.Controls.Add(Me.lblPassword)
        Me.SwGroupBoxFTP.Controls.Add(Me.cbFTPPassive)
        Me.SwGroupBoxFTP.Controls.Add(Me.cbFTPAnonymous)
        Me.SwGroupBoxFTP.Controls.Add(Me.rbFTPImplicit)
        Me.SwGroupBoxFTP.Controls.Add(Me.rbFTPExplicit)
        Me.SwGroupBoxFTP.Controls.Add(Me.txtPath)
        Me.SwGroupBoxFTP.Controls.Add(Me.lblPath)
        Me.SwGroupBoxFTP.Location = New System.Drawing.Point(88, 120)
        Me.SwGroupBoxFTP.Name = "SwGroupBoxFTP"
        Me.SwGroupBoxFTP.Size = New System.Drawing.Size(720, 168)
        Me.SwGroupBoxFTP.TabIndex = 74
        Me.SwGroupBoxFTP.TabStop = False
        Me.SwGroupBoxFTP.Text = "FTP"
        '
        'txtPrefix
        '
        Me.txtPrefix.EnableSpellChecking = False
        Me.txtPrefix.Location = New System.Drawing.Point(120, 136)
        Me.txtPrefix.MaxLength = 30
        Me.txtPrefix.Name = "txtPrefix"
        Me.txtPrefix.Size = New System.Drawing.Size(400, 24)
        Me.txtPrefix.TabIndex = 78
        Me.txtPrefix.Z_Val_FieldReference = Nothing
        Me.txtPrefix.Z_Val_MaskEdit = ""
        Me.txtPrefix.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtPrefix.Z_Val_Required = False
        Me.txtPrefix.Z_Val_ShowErrorIcon = False
        Me.txtPrefix.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtPrefix.Z_Val_ValidText = Nothing
        Me.txtPrefix.ZColumnName = ""
        Me.txtPrefix.ZControlId = 1
        Me.txtPrefix.ZDataType = Nothing
        Me.txtPrefix.ZIsKey = False
        Me.txtPrefix.ZNotesMiscKey = False
        Me.txtPrefix.ZScreenPartId = 0
        Me.txtPrefix.ZTableName = Nothing
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(16, 136)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(136, 24)
        Me.SwLabel1.TabIndex = 79
        Me.SwLabel1.Text = "Prefix:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = 0
        '
        'rbFTPImplicit
        '
        Me.rbFTPImplicit.BackColor = System.Drawing.Color.Transparent
        Me.rbFTPImplicit.Location = New System.Drawing.Point(592, 29)
        Me.rbFTPImplicit.Name = "rbFTPImplicit"
        Me.rbFTPImplicit.Size = New System.Drawing.Size(120, 32)
        Me.rbFTPImplicit.TabIndex = 76
        Me.rbFTPImplicit.Text = "Implicit SSL"
        Me.rbFTPImplicit.UseVisualStyleBackColor = False
        Me.rbFTPImplicit.ZCheckedColor = 0
        Me.rbFTPImplicit.ZColumnName = ""
        Me.rbFTPImplicit.ZControlId = 0
        Me.rbFTPImplicit.ZDatabaseValue = "Female"
        Me.rbFTPImplicit.ZFamily = 1
        Me.rbFTPImplicit.ZIsKey = False
        Me.rbFTPImplicit.ZSaveValue = ""
        Me.rbFTPImplicit.ZTableName = Nothing
        '
        'rbFTPExplicit
        '
        Me.rbFTPExplicit.BackColor = System.Drawing.Color.Transparent
        Me.rbFTPExplicit.Location = New System.Drawing.Point(592, 53)
        Me.rbFTPExplicit.Name = "rbFTPExplicit"
        Me.rbFTPExplicit.Size = New System.Drawing.Size(120, 32)
        Me.rbFTPExplicit.TabIndex = 76
        Me.rbFTPExplicit.Text = "Explicit SSL"
        Me.rbFTPExplicit.UseVisualStyleBackColor = False
        Me.rbFTPExplicit.ZCheckedColor = 0
        Me.rbFTPExplicit.ZColumnName = ""
        Me.rbFTPExplicit.ZControlId = 0
        Me.rbFTPExplicit.ZDatabaseValue = "Female"
        Me.rbFTPExplicit.ZFamily = 1
        Me.rbFTPExplicit.ZIsKey = False
        Me.rbFTPExplicit.ZSaveValue = ""
        Me.rbFTPExplicit.ZTableName = Nothing
        '
        'txtPath
        '
        Me.txtPath.EnableSpellChecking = False
        Me.txtPath.Location = New System.Drawing.Point(120, 107)
        Me.txtPath.MaxLength = 30
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(400, 24)
        Me.txtPath.TabIndex = 76
        Me.txtPath.Z_Val_FieldReference = Nothing
        Me.txtPath.Z_Val_MaskEdit = ""
        Me.txtPath.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtPath.Z_Val_Required = False
        Me.txtPath.Z_Val_ShowErrorIcon = False
        Me.txtPath.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtPath.Z_Val_ValidText = Nothing
        Me.txtPath.ZColumnName = ""
        Me.txtPath.ZControlId = 1
        Me.txtPath.ZDataType = Nothing
        Me.txtPath.ZIsKey = False
        Me.txtPath.ZNotesMiscKey = False
        Me.txtPath.ZScreenPartId = 0
        Me.txtPath.ZTableName = Nothing
        '
        'lblPath
        '
        Me.lblPath.BackColor = System.Drawing.Color.Transparent
        Me.lblPath.Location = New System.Drawing.Point(16, 109)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(136, 24)
        Me.lblPath.TabIndex = 77
        Me.lblPath.Text = "Upload Folder:"
        Me.lblPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPath.ZControlId = 0
        '
        'swGroupBoxEmail
        '
        Me.swGroupBoxEmail.BackColor = System.Drawing.SystemColors.Control
        Me.swGroupBoxEmail.Controls.Add(Me.cmbCC)
        Me.swGroupBoxEmail.Controls.Add(Me.cmbContacts)
        Me.swGroupBoxEmail.Controls.Add(Me.lblEmailAttachments)
        Me.swGroupBoxEmail.Controls.Add(Me.lblBody)
        Me.swGroupBoxEmail.Controls.Add(Me.txtEMBody)
        Me.swGroupBoxEmail.Controls.Add(Me.txtEMCC)
        Me.swGroupBoxEmail.Controls.Add(Me.lblCC)
        Me.swGroupBoxEmail.Controls.Add(Me.txtEMSubject)
        Me.swGroupBoxEmail.Controls.Add(Me.txtEMTo)
        Me.swGroupBoxEmail.Controls.Add(Me.lblSubject)
        Me.swGroupBoxEmail.Controls.Add(Me.lblTo)
        Me.swGroupBoxEmail.Controls.Add(Me.SwGroupBoxAdvEM)
        Me.swGroupBoxEmail.Controls.Add(Me.lblEMPassword)
        Me.swGroupBoxEmail.Controls.Add(Me.lblEMUser)
        Me.swGroupBoxEmail.Controls.Add(Me.txtEMUser)
        Me.swGroupBoxEmail.Controls.Add(Me.txtEMPassword)
        Me.swGroupBoxEmail.Location = New System.Drawing.Point(88, 296)
        Me.swGroupBoxEmail.Name = "swGroupBoxEmail"
        Me.swGroupBoxEmail.Size = New System.Drawing.Size(720, 296)
        Me.swGroupBoxEmail.TabIndex = 75
        Me.swGroupBoxEmail.TabStop = False
        Me.swGroupBoxEmail.Text = "Email"
        '
        'cmbCC
        '
        Me.cmbCC.AllowDrop = True
        Me.cmbCC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCC.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCC.Location = New System.Drawing.Point(88, 76)
        Me.cmbCC.MaxLength = 200
        Me.cmbCC.Name = "cmbCC"
        Me.cmbCC.Size = New System.Drawing.Size(280, 26)
        Me.cmbCC.TabIndex = 79
        Me.cmbCC.ZColumnName = ""
        Me.cmbCC.ZComboBoxId = 1
        Me.cmbCC.ZControlId = 0
        Me.cmbCC.ZDataType = "Number"
        Me.cmbCC.ZIsKey = False
        Me.cmbCC.ZTableName = Nothing
        '
        'cmbContacts
        '
        Me.cmbContacts.AllowDrop = True
        Me.cmbContacts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbContacts.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbContacts.Location = New System.Drawing.Point(88, 44)
        Me.cmbContacts.MaxLength = 200
        Me.cmbContacts.Name = "cmbContacts"
        Me.cmbContacts.Size = New System.Drawing.Size(280, 26)
        Me.cmbContacts.TabIndex = 78
        Me.cmbContacts.ZColumnName = ""
        Me.cmbContacts.ZComboBoxId = 1
        Me.cmbContacts.ZControlId = 0
        Me.cmbContacts.ZDataType = "Number"
        Me.cmbContacts.ZIsKey = False
        Me.cmbContacts.ZTableName = Nothing
        '
        'lblEmailAttachments
        '
        Me.lblEmailAttachments.BackColor = System.Drawing.Color.Transparent
        Me.lblEmailAttachments.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmailAttachments.ForeColor = System.Drawing.Color.Red
        Me.lblEmailAttachments.Location = New System.Drawing.Point(85, 10)
        Me.lblEmailAttachments.Name = "lblEmailAttachments"
        Me.lblEmailAttachments.Size = New System.Drawing.Size(368, 31)
        Me.lblEmailAttachments.TabIndex = 77
        Me.lblEmailAttachments.Text = "Email attachment files"
        Me.lblEmailAttachments.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblEmailAttachments.ZControlId = 0
        '
        'lblBody
        '
        Me.lblBody.BackColor = System.Drawing.Color.Transparent
        Me.lblBody.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBody.Location = New System.Drawing.Point(8, 144)
        Me.lblBody.Name = "lblBody"
        Me.lblBody.Size = New System.Drawing.Size(80, 31)
        Me.lblBody.TabIndex = 35
        Me.lblBody.Text = "Message:"
        Me.lblBody.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblBody.ZControlId = 0
        '
        'txtEMBody
        '
        Me.txtEMBody.EnableSpellChecking = False
        Me.txtEMBody.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMBody.Location = New System.Drawing.Point(88, 143)
        Me.txtEMBody.MaxLength = 2000
        Me.txtEMBody.Multiline = True
        Me.txtEMBody.Name = "txtEMBody"
        Me.txtEMBody.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtEMBody.Size = New System.Drawing.Size(280, 144)
        Me.txtEMBody.TabIndex = 27
        Me.txtEMBody.Z_Val_FieldReference = Nothing
        Me.txtEMBody.Z_Val_MaskEdit = ""
        Me.txtEMBody.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtEMBody.Z_Val_Required = False
        Me.txtEMBody.Z_Val_ShowErrorIcon = False
        Me.txtEMBody.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtEMBody.Z_Val_ValidText = Nothing
        Me.txtEMBody.ZColumnName = ""
        Me.txtEMBody.ZControlId = 1
        Me.txtEMBody.ZDataType = Nothing
        Me.txtEMBody.ZIsKey = False
        Me.txtEMBody.ZNotesMiscKey = False
        Me.txtEMBody.ZScreenPartId = 0
        Me.txtEMBody.ZTableName = Nothing
        '
        'txtEMCC
        '
        Me.txtEMCC.EnableSpellChecking = False
        Me.txtEMCC.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMCC.Location = New System.Drawing.Point(368, 73)
        Me.txtEMCC.MaxLength = 30
        Me.txtEMCC.Name = "txtEMCC"
        Me.txtEMCC.Size = New System.Drawing.Size(21, 24)
        Me.txtEMCC.TabIndex = 25
        Me.txtEMCC.Visible = False
        Me.txtEMCC.Z_Val_FieldReference = Nothing
        Me.txtEMCC.Z_Val_MaskEdit = ""
        Me.txtEMCC.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtEMCC.Z_Val_Required = False
        Me.txtEMCC.Z_Val_ShowErrorIcon = False
        Me.txtEMCC.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtEMCC.Z_Val_ValidText = Nothing
        Me.txtEMCC.ZColumnName = ""
        Me.txtEMCC.ZControlId = 1
        Me.txtEMCC.ZDataType = Nothing
        Me.txtEMCC.ZIsKey = False
        Me.txtEMCC.ZNotesMiscKey = False
        Me.txtEMCC.ZScreenPartId = 0
        Me.txtEMCC.ZTableName = Nothing
        '
        'lblCC
        '
        Me.lblCC.BackColor = System.Drawing.Color.Transparent
        Me.lblCC.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCC.Location = New System.Drawing.Point(8, 74)
        Me.lblCC.Name = "lblCC"
        Me.lblCC.Size = New System.Drawing.Size(40, 31)
        Me.lblCC.TabIndex = 26
        Me.lblCC.Text = "Cc:"
        Me.lblCC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCC.ZControlId = 0
        '
        'txtEMSubject
        '
        Me.txtEMSubject.EnableSpellChecking = False
        Me.txtEMSubject.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMSubject.Location = New System.Drawing.Point(88, 108)
        Me.txtEMSubject.MaxLength = 50
        Me.txtEMSubject.Name = "txtEMSubject"
        Me.txtEMSubject.Size = New System.Drawing.Size(280, 24)
        Me.txtEMSubject.TabIndex = 26
        Me.txtEMSubject.Z_Val_FieldReference = Nothing
        Me.txtEMSubject.Z_Val_MaskEdit = ""
        Me.txtEMSubject.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtEMSubject.Z_Val_Required = False
        Me.txtEMSubject.Z_Val_ShowErrorIcon = False
        Me.txtEMSubject.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtEMSubject.Z_Val_ValidText = Nothing
        Me.txtEMSubject.ZColumnName = ""
        Me.txtEMSubject.ZControlId = 1
        Me.txtEMSubject.ZDataType = Nothing
        Me.txtEMSubject.ZIsKey = False
        Me.txtEMSubject.ZNotesMiscKey = False
        Me.txtEMSubject.ZScreenPartId = 0
        Me.txtEMSubject.ZTableName = Nothing
        '
        'txtEMTo
        '
        Me.txtEMTo.EnableSpellChecking = False
        Me.txtEMTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMTo.Location = New System.Drawing.Point(368, 46)
        Me.txtEMTo.MaxLength = 40
        Me.txtEMTo.Name = "txtEMTo"
        Me.txtEMTo.Size = New System.Drawing.Size(21, 24)
        Me.txtEMTo.TabIndex = 24
        Me.txtEMTo.Visible = False
        Me.txtEMTo.Z_Val_FieldReference = Nothing
        Me.txtEMTo.Z_Val_MaskEdit = ""
        Me.txtEMTo.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtEMTo.Z_Val_Required = False
        Me.txtEMTo.Z_Val_ShowErrorIcon = False
        Me.txtEMTo.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtEMTo.Z_Val_ValidText = Nothing
        Me.txtEMTo.ZColumnName = ""
        Me.txtEMTo.ZControlId = 1
        Me.txtEMTo.ZDataType = Nothing
        Me.txtEMTo.ZIsKey = False
        Me.txtEMTo.ZNotesMiscKey = False
        Me.txtEMTo.ZScreenPartId = 0
        Me.txtEMTo.ZTableName = Nothing
        '
        'lblSubject
        '
        Me.lblSubject.BackColor = System.Drawing.Color.Transparent
        Me.lblSubject.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubject.Location = New System.Drawing.Point(8, 105)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(64, 31)
        Me.lblSubject.TabIndex = 22
        Me.lblSubject.Text = "Subject:"
        Me.lblSubject.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSubject.ZControlId = 0
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTo.Location = New System.Drawing.Point(8, 41)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(48, 31)
        Me.lblTo.TabIndex = 21
        Me.lblTo.Text = "To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTo.ZControlId = 0
        '
        'SwGroupBoxAdvEM
        '
        Me.SwGroupBoxAdvEM.BackColor = System.Drawing.SystemColors.Control
        Me.SwGroupBoxAdvEM.Controls.Add(Me.cbEMAuthenticate)
        Me.SwGroupBoxAdvEM.Controls.Add(Me.cbEMSecure)
        Me.SwGroupBoxAdvEM.Controls.Add(Me.rbEMImplicit)
        Me.SwGroupBoxAdvEM.Controls.Add(Me.rbEMExplicit)
        Me.SwGroupBoxAdvEM.Controls.Add(Me.txtEMServer)
        Me.SwGroupBoxAdvEM.Controls.Add(Me.lblEMHost)
        Me.SwGroupBoxAdvEM.Controls.Add(Me.txtEMPort)
        Me.SwGroupBoxAdvEM.Controls.Add(Me.lblEMPort)
        Me.SwGroupBoxAdvEM.Location = New System.Drawing.Point(392, 112)
        Me.SwGroupBoxAdvEM.Name = "SwGroupBoxAdvEM"
        Me.SwGroupBoxAdvEM.Size = New System.Drawing.Size(320, 176)
        Me.SwGroupBoxAdvEM.TabIndex = 76
        Me.SwGroupBoxAdvEM.TabStop = False
        Me.SwGroupBoxAdvEM.Text = "Advanced Email Settings"
        '
        'cbEMAuthenticate
        '
        Me.cbEMAuthenticate.BackColor = System.Drawing.Color.Transparent
        Me.cbEMAuthenticate.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbEMAuthenticate.Location = New System.Drawing.Point(176, 96)
        Me.cbEMAuthenticate.Name = "cbEMAuthenticate"
        Me.cbEMAuthenticate.Size = New System.Drawing.Size(120, 24)
        Me.cbEMAuthenticate.TabIndex = 78
        Me.cbEMAuthenticate.Text = "Authenticate"
        Me.cbEMAuthenticate.UseVisualStyleBackColor = False
        Me.cbEMAuthenticate.ZCheckedColor = 0
        Me.cbEMAuthenticate.ZColumnName = "popup_contra_indications"
        Me.cbEMAuthenticate.ZControlId = 0
        Me.cbEMAuthenticate.ZDatabaseValue = Nothing
        Me.cbEMAuthenticate.ZIsKey = False
        Me.cbEMAuthenticate.ZSaveValue = "Y"
        Me.cbEMAuthenticate.ZTableName = Nothing
        '
        'cbEMSecure
        '
        Me.cbEMSecure.BackColor = System.Drawing.Color.Transparent
        Me.cbEMSecure.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbEMSecure.Location = New System.Drawing.Point(16, 96)
        Me.cbEMSecure.Name = "cbEMSecure"
        Me.cbEMSecure.Size = New System.Drawing.Size(80, 24)
        Me.cbEMSecure.TabIndex = 32
        Me.cbEMSecure.Text = "Secure"
        Me.cbEMSecure.UseVisualStyleBackColor = False
        Me.cbEMSecure.ZCheckedColor = 0
        Me.cbEMSecure.ZColumnName = "popup_contra_indications"
        Me.cbEMSecure.ZControlId = 0
        Me.cbEMSecure.ZDatabaseValue = Nothing
        Me.cbEMSecure.ZIsKey = False
        Me.cbEMSecure.ZSaveValue = "Y"
        Me.cbEMSecure.ZTableName = Nothing
        '
        'rbEMImplicit
        '
        Me.rbEMImplicit.BackColor = System.Drawing.Color.Transparent
        Me.rbEMImplicit.Location = New System.Drawing.Point(32, 120)
        Me.rbEMImplicit.Name = "rbEMImplicit"
        Me.rbEMImplicit.Size = New System.Drawing.Size(120, 32)
        Me.rbEMImplicit.TabIndex = 33
        Me.rbEMImplicit.Text = "Implicit SSL"
        Me.rbEMImplicit.UseVisualStyleBackColor = False
        Me.rbEMImplicit.ZCheckedColor = 0
        Me.rbEMImplicit.ZColumnName = "sex"
        Me.rbEMImplicit.ZControlId = 0
        Me.rbEMImplicit.ZDatabaseValue = "Female"
        Me.rbEMImplicit.ZFamily = 1
        Me.rbEMImplicit.ZIsKey = False
        Me.rbEMImplicit.ZSaveValue = ""
        Me.rbEMImplicit.ZTableName = Nothing
        '
        'rbEMExplicit
        '
        Me.rbEMExplicit.BackColor = System.Drawing.Color.Transparent
        Me.rbEMExplicit.Location = New System.Drawing.Point(32, 144)
        Me.rbEMExplicit.Name = "rbEMExplicit"
        Me.rbEMExplicit.Size = New System.Drawing.Size(120, 32)
        Me.rbEMExplicit.TabIndex = 34
        Me.rbEMExplicit.Text = "Explicit SSL"
        Me.rbEMExplicit.UseVisualStyleBackColor = False
        Me.rbEMExplicit.ZCheckedColor = 0
        Me.rbEMExplicit.ZColumnName = "sex"
        Me.rbEMExplicit.ZControlId = 0
        Me.rbEMExplicit.ZDatabaseValue = "Female"
        Me.rbEMExplicit.ZFamily = 1
        Me.rbEMExplicit.ZIsKey = False
        Me.rbEMExplicit.ZSaveValue = ""
        Me.rbEMExplicit.ZTableName = Nothing
        '
        'txtEMServer
        '
        Me.txtEMServer.EnableSpellChecking = False
        Me.txtEMServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMServer.Location = New System.Drawing.Point(128, 32)
        Me.txtEMServer.MaxLength = 50
        Me.txtEMServer.Name = "txtEMServer"
        Me.txtEMServer.Size = New System.Drawing.Size(176, 24)
        Me.txtEMServer.TabIndex = 30
        Me.txtEMServer.Z_Val_FieldReference = Nothing
        Me.txtEMServer.Z_Val_MaskEdit = ""
        Me.txtEMServer.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtEMServer.Z_Val_Required = False
        Me.txtEMServer.Z_Val_ShowErrorIcon = False
        Me.txtEMServer.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtEMServer.Z_Val_ValidText = Nothing
        Me.txtEMServer.ZColumnName = ""
        Me.txtEMServer.ZControlId = 1
        Me.txtEMServer.ZDataType = Nothing
        Me.txtEMServer.ZIsKey = False
        Me.txtEMServer.ZNotesMiscKey = False
        Me.txtEMServer.ZScreenPartId = 0
        Me.txtEMServer.ZTableName = Nothing
        '
        'lblEMHost
        '
        Me.lblEMHost.BackColor = System.Drawing.Color.Transparent
        Me.lblEMHost.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEMHost.Location = New System.Drawing.Point(8, 32)
        Me.lblEMHost.Name = "lblEMHost"
        Me.lblEMHost.Size = New System.Drawing.Size(120, 31)
        Me.lblEMHost.TabIndex = 31
        Me.lblEMHost.Text = "Server Address:"
        Me.lblEMHost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblEMHost.ZControlId = 0
        '
        'txtEMPort
        '
        Me.txtEMPort.EnableSpellChecking = False
        Me.txtEMPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMPort.Location = New System.Drawing.Point(128, 64)
        Me.txtEMPort.MaxLength = 5
        Me.txtEMPort.Name = "txtEMPort"
        Me.txtEMPort.Size = New System.Drawing.Size(48, 24)
        Me.txtEMPort.TabIndex = 31
        Me.txtEMPort.Text = "25"
        Me.txtEMPort.Z_Val_FieldReference = Nothing
        Me.txtEMPort.Z_Val_MaskEdit = ""
        Me.txtEMPort.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtEMPort.Z_Val_Required = False
        Me.txtEMPort.Z_Val_ShowErrorIcon = False
        Me.txtEMPort.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtEMPort.Z_Val_ValidText = ""
        Me.txtEMPort.ZColumnName = ""
        Me.txtEMPort.ZControlId = 1
        Me.txtEMPort.ZDataType = Nothing
        Me.txtEMPort.ZIsKey = False
        Me.txtEMPort.ZNotesMiscKey = False
        Me.txtEMPort.ZScreenPartId = 0
        Me.txtEMPort.ZTableName = Nothing
        '
        'lblEMPort
        '
        Me.lblEMPort.BackColor = System.Drawing.Color.Transparent
        Me.lblEMPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEMPort.Location = New System.Drawing.Point(8, 56)
        Me.lblEMPort.Name = "lblEMPort"
        Me.lblEMPort.Size = New System.Drawing.Size(40, 31)
        Me.lblEMPort.TabIndex = 77
        Me.lblEMPort.Text = "Port:"
        Me.lblEMPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblEMPort.ZControlId = 0
        '
        'lblEMPassword
        '
        Me.lblEMPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblEMPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEMPassword.Location = New System.Drawing.Point(389, 73)
        Me.lblEMPassword.Name = "lblEMPassword"
        Me.lblEMPassword.Size = New System.Drawing.Size(88, 31)
        Me.lblEMPassword.TabIndex = 33
        Me.lblEMPassword.Text = "Password:"
        Me.lblEMPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblEMPassword.ZControlId = 0
        '
        'lblEMUser
        '
        Me.lblEMUser.BackColor = System.Drawing.Color.Transparent
        Me.lblEMUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEMUser.Location = New System.Drawing.Point(389, 41)
        Me.lblEMUser.Name = "lblEMUser"
        Me.lblEMUser.Size = New System.Drawing.Size(88, 31)
        Me.lblEMUser.TabIndex = 32
        Me.lblEMUser.Text = "User Name:"
        Me.lblEMUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblEMUser.ZControlId = 0
        '
        'txtEMUser
        '
        Me.txtEMUser.EnableSpellChecking = False
        Me.txtEMUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMUser.Location = New System.Drawing.Point(509, 44)
        Me.txtEMUser.MaxLength = 40
        Me.txtEMUser.Name = "txtEMUser"
        Me.txtEMUser.Size = New System.Drawing.Size(176, 24)
        Me.txtEMUser.TabIndex = 28
        Me.txtEMUser.Z_Val_FieldReference = Nothing
        Me.txtEMUser.Z_Val_MaskEdit = ""
        Me.txtEMUser.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtEMUser.Z_Val_Required = False
        Me.txtEMUser.Z_Val_ShowErrorIcon = False
        Me.txtEMUser.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtEMUser.Z_Val_ValidText = Nothing
        Me.txtEMUser.ZColumnName = ""
        Me.txtEMUser.ZControlId = 1
        Me.txtEMUser.ZDataType = Nothing
        Me.txtEMUser.ZIsKey = False
        Me.txtEMUser.ZNotesMiscKey = False
        Me.txtEMUser.ZScreenPartId = 0
        Me.txtEMUser.ZTableName = Nothing
        '
        'txtEMPassword
        '
        Me.txtEMPassword.EnableSpellChecking = False
        Me.txtEMPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMPassword.Location = New System.Drawing.Point(509, 76)
        Me.txtEMPassword.MaxLength = 30
        Me.txtEMPassword.Name = "txtEMPassword"
        Me.txtEMPassword.PasswordChar = "*"c
        Me.txtEMPassword.Size = New System.Drawing.Size(176, 24)
        Me.txtEMPassword.TabIndex = 29
        Me.txtEMPassword.Z_Val_FieldReference = Nothing
        Me.txtEMPassword.Z_Val_MaskEdit = ""
        Me.txtEMPassword.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtEMPassword.Z_Val_Required = False
        Me.txtEMPassword.Z_Val_ShowErrorIcon = False
        Me.txtEMPassword.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtEMPassword.Z_Val_ValidText = Nothing
        Me.txtEMPassword.ZColumnName = ""
        Me.txtEMPassword.ZControlId = 1
        Me.txtEMPassword.ZDataType = Nothing
        Me.txtEMPassword.ZIsKey = False
        Me.txtEMPassword.ZNotesMiscKey = False
        Me.txtEMPassword.ZScreenPartId = 0
        Me.txtEMPassword.ZTableName = Nothing
        '
        'ExternalReporting
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(818, 604)
        Me.Controls.Add(Me.swGroupBoxEmail)
        Me.Controls.Add(Me.cmbFacility)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.SwGroupBoxFTP)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.lblTransferMethod)
        Me.Controls.Add(Me.rbEmail)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.rbFTP)
        Me.Controls.Add(Me.lblFacility)
        Me.Name = "ExternalReporting"
        Me.Text = "ExternalReporting"
        Me.Controls.SetChildIndex(Me.lblFacility, 0)
        Me.Controls.SetChildIndex(Me.rbFTP, 0)
        Me.Controls.SetChildIndex(Me.lblFile, 0)
        Me.Controls.SetChildIndex(Me.rbEmail, 0)
        Me.Controls.SetChildIndex(Me.lblTransferMethod, 0)
        Me.Controls.SetChildIndex(Me.btnBrowse, 0)
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.SwGroupBoxFTP, 0)
        Me.Controls.SetChildIndex(Me.txtFile, 0)
        Me.Controls.SetChildIndex(Me.cmbFacility, 0)
        Me.Controls.SetChildIndex(Me.swGroupBoxEmail, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SwGroupBoxFTP.ResumeLayout(False)
        Me.SwGroupBoxFTP.PerformLayout()
        Me.swGroupBoxEmail.ResumeLayout(False)
        Me.swGroupBoxEmail.PerformLayout()
        Me.SwGroupBoxAdvEM.ResumeLayout(False)
        Me.SwGroupBoxAdvEM.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblFacility As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblFile As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtFile As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents rbFTP As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbEmail As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents lblTransferMethod As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents btnSend As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cmbFacility As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents btnBrowse As Melralin.Solutions.swWindowControls.swFileOpen
    Friend WithEvents lblHostName As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblUserName As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblPassword As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblPort As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwGroupBoxFTP As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblSubject As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblCC As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtFTPPort As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents cbFTPSecure As Melralin.Solutions.swWindowControls.swCheckBox
    Friend WithEvents cbFTPAnonymous As Melralin.Solutions.swWindowControls.swCheckBox
    Friend WithEvents txtFTPHost As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtFTPUser As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtFTPPassword As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents cbFTPPassive As Melralin.Solutions.swWindowControls.swCheckBox
    Friend WithEvents rbFTPImplicit As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbFTPExplicit As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents txtEMCC As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtEMSubject As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtEMTo As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtEMBody As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents lblBody As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents swGroupBoxEmail As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents SwGroupBoxAdvEM As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents cbEMSecure As Melralin.Solutions.swWindowControls.swCheckBox
    Friend WithEvents txtEMUser As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents lblEMUser As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblEMHost As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtEMPassword As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents lblEMPassword As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtEMPort As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents lblEMPort As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents rbEMImplicit As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbEMExplicit As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents txtEMServer As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents cbEMAuthenticate As Melralin.Solutions.swWindowControls.swCheckBox
    Friend WithEvents lblPath As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtPath As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtPrefix As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblEmailAttachments As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents cmbContacts As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents cmbCC As Melralin.Solutions.swWindowControls.swComboBox
End Class
