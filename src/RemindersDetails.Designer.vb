Option Explicit On

Partial Class RemindersDetails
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents gpReminder As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents txtMessage As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents lblEndDate As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents gpContactInformation As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents SwLabel4 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtEmail As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtPhone As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtAddress As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtContactPref As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents SwLabel2 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel3 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents gbPatientInfo As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents txtFirstName As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtLastName As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents lblFirstName As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblLastName As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblReason As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtRuleName As Melralin.Solutions.swWindowControls.swTextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gpReminder = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.txtMessage = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lblReason = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblEndDate = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtRuleName = New Melralin.Solutions.swWindowControls.swTextBox
        Me.gpContactInformation = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.SwLabel4 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtEmail = New Melralin.Solutions.swWindowControls.swTextBox
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtPhone = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtAddress = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtContactPref = New Melralin.Solutions.swWindowControls.swTextBox
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel
        Me.gbPatientInfo = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.txtFirstName = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtLastName = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lblFirstName = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblLastName = New Melralin.Solutions.swWindowControls.swLabel
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpReminder.SuspendLayout()
        Me.gpContactInformation.SuspendLayout()
        Me.gbPatientInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'swButtonClose
        '
        Me.swButtonClose.Name = "swButtonClose"
        '
        'pnlStandard
        '
        Me.pnlStandard.Name = "pnlStandard"
        Me.pnlStandard.Size = New System.Drawing.Size(80, 460)
        '
        'gpReminder
        '
        Me.gpReminder.Controls.Add(Me.txtMessage)
        Me.gpReminder.Controls.Add(Me.lblReason)
        Me.gpReminder.Controls.Add(Me.lblEndDate)
        Me.gpReminder.Controls.Add(Me.txtRuleName)
        Me.gpReminder.Location = New System.Drawing.Point(88, 248)
        Me.gpReminder.Name = "gpReminder"
        Me.gpReminder.Size = New System.Drawing.Size(552, 208)
        Me.gpReminder.TabIndex = 85
        Me.gpReminder.TabStop = False
        Me.gpReminder.Text = "Reminder"
        '
        'txtMessage
        '
        Me.txtMessage.BackColor = System.Drawing.Color.White
        Me.txtMessage.Location = New System.Drawing.Point(168, 56)
        Me.txtMessage.MaxLength = 2000
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ReadOnly = True
        Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMessage.Size = New System.Drawing.Size(376, 144)
        Me.txtMessage.TabIndex = 80
        Me.txtMessage.Text = ""
        Me.txtMessage.Z_Val_FieldReference = Nothing
        Me.txtMessage.Z_Val_MaskEdit = ""
        Me.txtMessage.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.Any_Char_Leading_Char_Ending_A_To_Z
        Me.txtMessage.Z_Val_Required = False
        Me.txtMessage.Z_Val_ShowErrorIcon = False
        Me.txtMessage.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Key_Press_Validation
        Me.txtMessage.Z_Val_ValidText = Nothing
        Me.txtMessage.ZColumnName = ""
        Me.txtMessage.ZControlId = 0
        Me.txtMessage.ZDataType = Nothing
        Me.txtMessage.ZIsKey = False
        Me.txtMessage.ZNotesMiscKey = False
        Me.txtMessage.ZScreenPartId = 0
        Me.txtMessage.ZTableName = Nothing
        '
        'lblReason
        '
        Me.lblReason.BackColor = System.Drawing.Color.Transparent
        Me.lblReason.Location = New System.Drawing.Point(24, 56)
        Me.lblReason.Name = "lblReason"
        Me.lblReason.Size = New System.Drawing.Size(88, 24)
        Me.lblReason.TabIndex = 79
        Me.lblReason.Text = "Message:"
        Me.lblReason.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEndDate
        '
        Me.lblEndDate.BackColor = System.Drawing.Color.Transparent
        Me.lblEndDate.Location = New System.Drawing.Point(24, 24)
        Me.lblEndDate.Name = "lblEndDate"
        Me.lblEndDate.Size = New System.Drawing.Size(88, 24)
        Me.lblEndDate.TabIndex = 77
        Me.lblEndDate.Text = "Name:"
        Me.lblEndDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRuleName
        '
        Me.txtRuleName.BackColor = System.Drawing.Color.White
        Me.txtRuleName.Location = New System.Drawing.Point(168, 24)
        Me.txtRuleName.Name = "txtRuleName"
        Me.txtRuleName.ReadOnly = True
        Me.txtRuleName.Size = New System.Drawing.Size(376, 24)
        Me.txtRuleName.TabIndex = 76
        Me.txtRuleName.Text = ""
        Me.txtRuleName.Z_Val_FieldReference = Nothing
        Me.txtRuleName.Z_Val_MaskEdit = ""
        Me.txtRuleName.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.Any_Char_Leading_Char_Ending_A_To_Z
        Me.txtRuleName.Z_Val_Required = False
        Me.txtRuleName.Z_Val_ShowErrorIcon = False
        Me.txtRuleName.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Key_Press_Validation
        Me.txtRuleName.Z_Val_ValidText = Nothing
        Me.txtRuleName.ZColumnName = "freq_count"
        Me.txtRuleName.ZControlId = 0
        Me.txtRuleName.ZDataType = "Number"
        Me.txtRuleName.ZIsKey = True
        Me.txtRuleName.ZNotesMiscKey = False
        Me.txtRuleName.ZScreenPartId = 0
        Me.txtRuleName.ZTableName = Nothing
        '
        'gpContactInformation
        '
        Me.gpContactInformation.Controls.Add(Me.SwLabel4)
        Me.gpContactInformation.Controls.Add(Me.txtEmail)
        Me.gpContactInformation.Controls.Add(Me.SwLabel1)
        Me.gpContactInformation.Controls.Add(Me.txtPhone)
        Me.gpContactInformation.Controls.Add(Me.txtAddress)
        Me.gpContactInformation.Controls.Add(Me.txtContactPref)
        Me.gpContactInformation.Controls.Add(Me.SwLabel2)
        Me.gpContactInformation.Controls.Add(Me.SwLabel3)
        Me.gpContactInformation.Location = New System.Drawing.Point(88, 96)
        Me.gpContactInformation.Name = "gpContactInformation"
        Me.gpContactInformation.Size = New System.Drawing.Size(552, 152)
        Me.gpContactInformation.TabIndex = 84
        Me.gpContactInformation.TabStop = False
        Me.gpContactInformation.Text = "Contact Information"
        '
        'SwLabel4
        '
        Me.SwLabel4.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel4.Location = New System.Drawing.Point(24, 120)
        Me.SwLabel4.Name = "SwLabel4"
        Me.SwLabel4.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel4.TabIndex = 79
        Me.SwLabel4.Text = "Email:"
        Me.SwLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtEmail
        '
        Me.txtEmail.BackColor = System.Drawing.Color.White
        Me.txtEmail.Location = New System.Drawing.Point(168, 120)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.ReadOnly = True
        Me.txtEmail.Size = New System.Drawing.Size(376, 24)
        Me.txtEmail.TabIndex = 78
        Me.txtEmail.Text = ""
        Me.txtEmail.Z_Val_FieldReference = Nothing
        Me.txtEmail.Z_Val_MaskEdit = ""
        Me.txtEmail.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.Any_Char_Leading_Char_Ending_A_To_Z
        Me.txtEmail.Z_Val_Required = False
        Me.txtEmail.Z_Val_ShowErrorIcon = False
        Me.txtEmail.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Key_Press_Validation
        Me.txtEmail.Z_Val_ValidText = Nothing
        Me.txtEmail.ZColumnName = "freq_count"
        Me.txtEmail.ZControlId = 0
        Me.txtEmail.ZDataType = "Number"
        Me.txtEmail.ZIsKey = True
        Me.txtEmail.ZNotesMiscKey = False
        Me.txtEmail.ZScreenPartId = 0
        Me.txtEmail.ZTableName = Nothing
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(24, 88)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel1.TabIndex = 77
        Me.SwLabel1.Text = "Phone:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPhone
        '
        Me.txtPhone.BackColor = System.Drawing.Color.White
        Me.txtPhone.Location = New System.Drawing.Point(168, 88)
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.ReadOnly = True
        Me.txtPhone.Size = New System.Drawing.Size(376, 24)
        Me.txtPhone.TabIndex = 76
        Me.txtPhone.Text = ""
        Me.txtPhone.Z_Val_FieldReference = Nothing
        Me.txtPhone.Z_Val_MaskEdit = ""
        Me.txtPhone.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.Any_Char_Leading_Char_Ending_A_To_Z
        Me.txtPhone.Z_Val_Required = False
        Me.txtPhone.Z_Val_ShowErrorIcon = False
        Me.txtPhone.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Key_Press_Validation
        Me.txtPhone.Z_Val_ValidText = Nothing
        Me.txtPhone.ZColumnName = "freq_count"
        Me.txtPhone.ZControlId = 0
        Me.txtPhone.ZDataType = "Number"
        Me.txtPhone.ZIsKey = True
        Me.txtPhone.ZNotesMiscKey = False
        Me.txtPhone.ZScreenPartId = 0
        Me.txtPhone.ZTableName = Nothing
        '
        'txtAddress
        '
        Me.txtAddress.BackColor = System.Drawing.Color.White
        Me.txtAddress.Location = New System.Drawing.Point(168, 56)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.ReadOnly = True
        Me.txtAddress.Size = New System.Drawing.Size(376, 24)
        Me.txtAddress.TabIndex = 75
        Me.txtAddress.Text = ""
        Me.txtAddress.Z_Val_FieldReference = Nothing
        Me.txtAddress.Z_Val_MaskEdit = ""
        Me.txtAddress.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.Any_Char_Leading_Char_Ending_A_To_Z
        Me.txtAddress.Z_Val_Required = False
        Me.txtAddress.Z_Val_ShowErrorIcon = False
        Me.txtAddress.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Key_Press_Validation
        Me.txtAddress.Z_Val_ValidText = Nothing
        Me.txtAddress.ZColumnName = "freq_count"
        Me.txtAddress.ZControlId = 0
        Me.txtAddress.ZDataType = "Number"
        Me.txtAddress.ZIsKey = True
        Me.txtAddress.ZNotesMiscKey = False
        Me.txtAddress.ZScreenPartId = 0
        Me.txtAddress.ZTableName = Nothing
        '
        'txtContactPref
        '
        Me.txtContactPref.BackColor = System.Drawing.Color.White
        Me.txtContactPref.Location = New System.Drawing.Point(168, 24)
        Me.txtContactPref.Name = "txtContactPref"
        Me.txtContactPref.ReadOnly = True
        Me.txtContactPref.Size = New System.Drawing.Size(208, 24)
        Me.txtContactPref.TabIndex = 74
        Me.txtContactPref.Text = ""
        Me.txtContactPref.Z_Val_FieldReference = Nothing
        Me.txtContactPref.Z_Val_MaskEdit = ""
        Me.txtContactPref.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.Any_Char_Leading_Char_Ending_A_To_Z
        Me.txtContactPref.Z_Val_Required = False
        Me.txtContactPref.Z_Val_ShowErrorIcon = False
        Me.txtContactPref.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Key_Press_Validation
        Me.txtContactPref.Z_Val_ValidText = Nothing
        Me.txtContactPref.ZColumnName = "freq_count"
        Me.txtContactPref.ZControlId = 0
        Me.txtContactPref.ZDataType = "Number"
        Me.txtContactPref.ZIsKey = True
        Me.txtContactPref.ZNotesMiscKey = False
        Me.txtContactPref.ZScreenPartId = 0
        Me.txtContactPref.ZTableName = Nothing
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(24, 56)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel2.TabIndex = 72
        Me.SwLabel2.Text = "Address:"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Location = New System.Drawing.Point(24, 24)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(144, 24)
        Me.SwLabel3.TabIndex = 73
        Me.SwLabel3.Text = "Contact Preference:"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbPatientInfo
        '
        Me.gbPatientInfo.Controls.Add(Me.txtFirstName)
        Me.gbPatientInfo.Controls.Add(Me.txtLastName)
        Me.gbPatientInfo.Controls.Add(Me.lblFirstName)
        Me.gbPatientInfo.Controls.Add(Me.lblLastName)
        Me.gbPatientInfo.Location = New System.Drawing.Point(88, 8)
        Me.gbPatientInfo.Name = "gbPatientInfo"
        Me.gbPatientInfo.Size = New System.Drawing.Size(552, 88)
        Me.gbPatientInfo.TabIndex = 83
        Me.gbPatientInfo.TabStop = False
        Me.gbPatientInfo.Text = "Patient"
        '
        'txtFirstName
        '
        Me.txtFirstName.BackColor = System.Drawing.Color.White
        Me.txtFirstName.Location = New System.Drawing.Point(168, 56)
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.ReadOnly = True
        Me.txtFirstName.Size = New System.Drawing.Size(208, 24)
        Me.txtFirstName.TabIndex = 75
        Me.txtFirstName.Text = ""
        Me.txtFirstName.Z_Val_FieldReference = Nothing
        Me.txtFirstName.Z_Val_MaskEdit = ""
        Me.txtFirstName.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.Any_Char_Leading_Char_Ending_A_To_Z
        Me.txtFirstName.Z_Val_Required = False
        Me.txtFirstName.Z_Val_ShowErrorIcon = False
        Me.txtFirstName.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Key_Press_Validation
        Me.txtFirstName.Z_Val_ValidText = Nothing
        Me.txtFirstName.ZColumnName = "freq_count"
        Me.txtFirstName.ZControlId = 0
        Me.txtFirstName.ZDataType = "Number"
        Me.txtFirstName.ZIsKey = True
        Me.txtFirstName.ZNotesMiscKey = False
        Me.txtFirstName.ZScreenPartId = 0
        Me.txtFirstName.ZTableName = Nothing
        '
        'txtLastName
        '
        Me.txtLastName.BackColor = System.Drawing.Color.White
        Me.txtLastName.Location = New System.Drawing.Point(168, 24)
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.ReadOnly = True
        Me.txtLastName.Size = New System.Drawing.Size(208, 24)
        Me.txtLastName.TabIndex = 74
        Me.txtLastName.Text = ""
        Me.txtLastName.Z_Val_FieldReference = Nothing
        Me.txtLastName.Z_Val_MaskEdit = ""
        Me.txtLastName.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.Any_Char_Leading_Char_Ending_A_To_Z
        Me.txtLastName.Z_Val_Required = False
        Me.txtLastName.Z_Val_ShowErrorIcon = False
        Me.txtLastName.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Key_Press_Validation
        Me.txtLastName.Z_Val_ValidText = Nothing
        Me.txtLastName.ZColumnName = "freq_count"
        Me.txtLastName.ZControlId = 0
        Me.txtLastName.ZDataType = "Number"
        Me.txtLastName.ZIsKey = True
        Me.txtLastName.ZNotesMiscKey = False
        Me.txtLastName.ZScreenPartId = 0
        Me.txtLastName.ZTableName = Nothing
        '
        'lblFirstName
        '
        Me.lblFirstName.BackColor = System.Drawing.Color.Transparent
        Me.lblFirstName.Location = New System.Drawing.Point(24, 56)
        Me.lblFirstName.Name = "lblFirstName"
        Me.lblFirstName.Size = New System.Drawing.Size(88, 24)
        Me.lblFirstName.TabIndex = 72
        Me.lblFirstName.Text = "First Name:"
        Me.lblFirstName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLastName
        '
        Me.lblLastName.BackColor = System.Drawing.Color.Transparent
        Me.lblLastName.Location = New System.Drawing.Point(24, 24)
        Me.lblLastName.Name = "lblLastName"
        Me.lblLastName.Size = New System.Drawing.Size(88, 24)
        Me.lblLastName.TabIndex = 73
        Me.lblLastName.Text = "Last Name:"
        Me.lblLastName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RemindersDetails
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(642, 460)
        Me.Controls.Add(Me.gpReminder)
        Me.Controls.Add(Me.gpContactInformation)
        Me.Controls.Add(Me.gbPatientInfo)
        Me.Name = "RemindersDetails"
        Me.Text = "Reminder Details"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.gbPatientInfo, 0)
        Me.Controls.SetChildIndex(Me.gpContactInformation, 0)
        Me.Controls.SetChildIndex(Me.gpReminder, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpReminder.ResumeLayout(False)
        Me.gpContactInformation.ResumeLayout(False)
        Me.gbPatientInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
