Partial Class GeneratePatientLists
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GeneratePatientLists))
        Me.tbGeneratePatientList = New Melralin.Solutions.swWindowControls.swTabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.lvPatientList = New Melralin.Solutions.swWindowControls.swListView
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.SwGroupBox4 = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.SwLabel4 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtAgeEnd = New Melralin.Solutions.swWindowControls.swTextBox
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtAgeBegin = New Melralin.Solutions.swWindowControls.swTextBox
        Me.SwLabel14 = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblAnd = New Melralin.Solutions.swWindowControls.swLabel
        Me.cmbAgeSearchType = New Melralin.Solutions.swWindowControls.swComboBox
        Me.rbAll = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbMale = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbFemale = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.cmbRace = New Melralin.Solutions.swWindowControls.swComboBox
        Me.cmbEthnicity = New Melralin.Solutions.swWindowControls.swComboBox
        Me.cmbLanguage = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel16 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwGroupBox3 = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.cbIncludeDate = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.dtpFromDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.lblTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblFrom = New Melralin.Solutions.swWindowControls.swLabel
        Me.dtpToDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.SwLabel5 = New Melralin.Solutions.swWindowControls.swLabel
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.fgQueryCodes = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.fgAvailableCodes = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.lblSelectedCodes = New Melralin.Solutions.swWindowControls.swLabel
        Me.btnAdd = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.gbCriteria = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.cmbCategories = New Melralin.Solutions.swWindowControls.swComboBox
        Me.txtIcdCode = New Melralin.Solutions.swWindowControls.swTextBox
        Me.SwLabel9 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtContains = New Melralin.Solutions.swWindowControls.swTextBox
        Me.SwLabel10 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel11 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel12 = New Melralin.Solutions.swWindowControls.swLabel
        Me.btnRemove = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.SwGroupBox2 = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.pbRemove = New Melralin.Solutions.swWindowControls.swButton
        Me.pbAdd = New Melralin.Solutions.swWindowControls.swButton
        Me.SwLabel13 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtResultValue = New Melralin.Solutions.swWindowControls.swTextBox
        Me.cmbLogicalValueExpression = New Melralin.Solutions.swWindowControls.swComboBox
        Me.rbOr = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbAnd = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.lvLabResultSearch = New Melralin.Solutions.swWindowControls.swListView
        Me.ColumnHeader13 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader14 = New System.Windows.Forms.ColumnHeader
        Me.SwLabel8 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cmbTestName = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel7 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwGroupBox1 = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.rbHasNot = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbHas = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.cmbMedications = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel6 = New Melralin.Solutions.swWindowControls.swLabel
        Me.pbSearch = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pbClearSearch = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pbPrint = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbGeneratePatientList.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SwGroupBox4.SuspendLayout()
        Me.SwGroupBox3.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.fgQueryCodes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgAvailableCodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCriteria.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SwGroupBox2.SuspendLayout()
        Me.SwGroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbPrint)
        Me.pnlStandard.Controls.Add(Me.pbClearSearch)
        Me.pnlStandard.Controls.Add(Me.pbSearch)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 564)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbSearch, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbClearSearch, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbPrint, 0)
        '
        'tbGeneratePatientList
        '
        Me.tbGeneratePatientList.Controls.Add(Me.TabPage1)
        Me.tbGeneratePatientList.Controls.Add(Me.TabPage2)
        Me.tbGeneratePatientList.Controls.Add(Me.TabPage3)
        Me.tbGeneratePatientList.Controls.Add(Me.TabPage4)
        Me.tbGeneratePatientList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbGeneratePatientList.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tbGeneratePatientList.Location = New System.Drawing.Point(80, 0)
        Me.tbGeneratePatientList.Name = "tbGeneratePatientList"
        Me.tbGeneratePatientList.SelectedIndex = 0
        Me.tbGeneratePatientList.Size = New System.Drawing.Size(898, 564)
        Me.tbGeneratePatientList.TabIndex = 9
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lvPatientList)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(890, 533)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Results"
        '
        'lvPatientList
        '
        Me.lvPatientList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader6, Me.ColumnHeader4, Me.ColumnHeader8, Me.ColumnHeader9})
        Me.lvPatientList.FullRowSelect = True
        Me.lvPatientList.GridLines = True
        Me.lvPatientList.HideSelection = False
        Me.lvPatientList.Location = New System.Drawing.Point(0, 0)
        Me.lvPatientList.MultiSelect = False
        Me.lvPatientList.Name = "lvPatientList"
        Me.lvPatientList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lvPatientList.Size = New System.Drawing.Size(888, 536)
        Me.lvPatientList.TabIndex = 8
        Me.lvPatientList.UseCompatibleStateImageBehavior = False
        Me.lvPatientList.View = System.Windows.Forms.View.Details
        Me.lvPatientList.ZAllowDelete = False
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "PatientId"
        Me.ColumnHeader5.Width = 0
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Last Name"
        Me.ColumnHeader2.Width = 172
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "First Name"
        Me.ColumnHeader3.Width = 169
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Date of birth"
        Me.ColumnHeader6.Width = 100
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Sex"
        Me.ColumnHeader4.Width = 74
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Race"
        Me.ColumnHeader8.Width = 175
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Ethnicity"
        Me.ColumnHeader9.Width = 175
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.SwGroupBox4)
        Me.TabPage2.Controls.Add(Me.SwLabel16)
        Me.TabPage2.Controls.Add(Me.SwGroupBox3)
        Me.TabPage2.Controls.Add(Me.SwLabel5)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(890, 533)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Date Range and Demographics "
        '
        'SwGroupBox4
        '
        Me.SwGroupBox4.Controls.Add(Me.SwLabel4)
        Me.SwGroupBox4.Controls.Add(Me.SwLabel3)
        Me.SwGroupBox4.Controls.Add(Me.txtAgeEnd)
        Me.SwGroupBox4.Controls.Add(Me.SwLabel2)
        Me.SwGroupBox4.Controls.Add(Me.SwLabel1)
        Me.SwGroupBox4.Controls.Add(Me.txtAgeBegin)
        Me.SwGroupBox4.Controls.Add(Me.SwLabel14)
        Me.SwGroupBox4.Controls.Add(Me.lblAnd)
        Me.SwGroupBox4.Controls.Add(Me.cmbAgeSearchType)
        Me.SwGroupBox4.Controls.Add(Me.rbAll)
        Me.SwGroupBox4.Controls.Add(Me.rbMale)
        Me.SwGroupBox4.Controls.Add(Me.rbFemale)
        Me.SwGroupBox4.Controls.Add(Me.cmbRace)
        Me.SwGroupBox4.Controls.Add(Me.cmbEthnicity)
        Me.SwGroupBox4.Controls.Add(Me.cmbLanguage)
        Me.SwGroupBox4.Location = New System.Drawing.Point(16, 56)
        Me.SwGroupBox4.Name = "SwGroupBox4"
        Me.SwGroupBox4.Size = New System.Drawing.Size(472, 232)
        Me.SwGroupBox4.TabIndex = 78
        Me.SwGroupBox4.TabStop = False
        Me.SwGroupBox4.Text = "Demographics"
        '
        'SwLabel4
        '
        Me.SwLabel4.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel4.Location = New System.Drawing.Point(8, 192)
        Me.SwLabel4.Name = "SwLabel4"
        Me.SwLabel4.Size = New System.Drawing.Size(80, 23)
        Me.SwLabel4.TabIndex = 58
        Me.SwLabel4.Text = "Langauge:"
        Me.SwLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel4.ZControlId = 0
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Location = New System.Drawing.Point(8, 152)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(72, 23)
        Me.SwLabel3.TabIndex = 57
        Me.SwLabel3.Text = "Ethnicity:"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel3.ZControlId = 0
        '
        'txtAgeEnd
        '
        Me.txtAgeEnd.Location = New System.Drawing.Point(400, 72)
        Me.txtAgeEnd.MaxLength = 50
        Me.txtAgeEnd.Name = "txtAgeEnd"
        Me.txtAgeEnd.Size = New System.Drawing.Size(40, 24)
        Me.txtAgeEnd.TabIndex = 71
        Me.txtAgeEnd.Visible = False
        Me.txtAgeEnd.Z_Val_FieldReference = Nothing
        Me.txtAgeEnd.Z_Val_MaskEdit = ""
        Me.txtAgeEnd.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtAgeEnd.Z_Val_Required = False
        Me.txtAgeEnd.Z_Val_ShowErrorIcon = False
        Me.txtAgeEnd.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtAgeEnd.Z_Val_ValidText = Nothing
        Me.txtAgeEnd.ZColumnName = "phone_1"
        Me.txtAgeEnd.ZControlId = 0
        Me.txtAgeEnd.ZDataType = Nothing
        Me.txtAgeEnd.ZIsKey = False
        Me.txtAgeEnd.ZNotesMiscKey = False
        Me.txtAgeEnd.ZScreenPartId = 0
        Me.txtAgeEnd.ZTableName = Nothing
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(8, 112)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(48, 23)
        Me.SwLabel2.TabIndex = 56
        Me.SwLabel2.Text = "Race:"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel2.ZControlId = 0
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(8, 72)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(48, 23)
        Me.SwLabel1.TabIndex = 55
        Me.SwLabel1.Text = "Age:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = 0
        '
        'txtAgeBegin
        '
        Me.txtAgeBegin.Location = New System.Drawing.Point(328, 72)
        Me.txtAgeBegin.MaxLength = 50
        Me.txtAgeBegin.Name = "txtAgeBegin"
        Me.txtAgeBegin.Size = New System.Drawing.Size(40, 24)
        Me.txtAgeBegin.TabIndex = 70
        Me.txtAgeBegin.Z_Val_FieldReference = Nothing
        Me.txtAgeBegin.Z_Val_MaskEdit = ""
        Me.txtAgeBegin.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtAgeBegin.Z_Val_Required = False
        Me.txtAgeBegin.Z_Val_ShowErrorIcon = False
        Me.txtAgeBegin.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtAgeBegin.Z_Val_ValidText = Nothing
        Me.txtAgeBegin.ZColumnName = "phone_1"
        Me.txtAgeBegin.ZControlId = 0
        Me.txtAgeBegin.ZDataType = Nothing
        Me.txtAgeBegin.ZIsKey = False
        Me.txtAgeBegin.ZNotesMiscKey = False
        Me.txtAgeBegin.ZScreenPartId = 0
        Me.txtAgeBegin.ZTableName = Nothing
        '
        'SwLabel14
        '
        Me.SwLabel14.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel14.Location = New System.Drawing.Point(8, 32)
        Me.SwLabel14.Name = "SwLabel14"
        Me.SwLabel14.Size = New System.Drawing.Size(56, 23)
        Me.SwLabel14.TabIndex = 54
        Me.SwLabel14.Text = "Sex:"
        Me.SwLabel14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel14.ZControlId = 0
        '
        'lblAnd
        '
        Me.lblAnd.BackColor = System.Drawing.Color.Transparent
        Me.lblAnd.Location = New System.Drawing.Point(368, 72)
        Me.lblAnd.Name = "lblAnd"
        Me.lblAnd.Size = New System.Drawing.Size(32, 23)
        Me.lblAnd.TabIndex = 69
        Me.lblAnd.Text = "and"
        Me.lblAnd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAnd.Visible = False
        Me.lblAnd.ZControlId = 0
        '
        'cmbAgeSearchType
        '
        Me.cmbAgeSearchType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAgeSearchType.Items.AddRange(New Object() {"Between", "Greater than or equal to", "Less than or equal to", "Equal to"})
        Me.cmbAgeSearchType.Location = New System.Drawing.Point(112, 72)
        Me.cmbAgeSearchType.Name = "cmbAgeSearchType"
        Me.cmbAgeSearchType.Size = New System.Drawing.Size(184, 26)
        Me.cmbAgeSearchType.TabIndex = 67
        Me.cmbAgeSearchType.ZColumnName = ""
        Me.cmbAgeSearchType.ZComboBoxId = -46
        Me.cmbAgeSearchType.ZControlId = 0
        Me.cmbAgeSearchType.ZDataType = Nothing
        Me.cmbAgeSearchType.ZIsKey = False
        Me.cmbAgeSearchType.ZTableName = Nothing
        '
        'rbAll
        '
        Me.rbAll.BackColor = System.Drawing.Color.Transparent
        Me.rbAll.Location = New System.Drawing.Point(288, 32)
        Me.rbAll.Name = "rbAll"
        Me.rbAll.Size = New System.Drawing.Size(48, 24)
        Me.rbAll.TabIndex = 64
        Me.rbAll.Text = "All"
        Me.rbAll.UseVisualStyleBackColor = False
        Me.rbAll.ZCheckedColor = 0
        Me.rbAll.ZColumnName = Nothing
        Me.rbAll.ZControlId = 0
        Me.rbAll.ZDatabaseValue = Nothing
        Me.rbAll.ZFamily = 0
        Me.rbAll.ZIsKey = False
        Me.rbAll.ZSaveValue = Nothing
        Me.rbAll.ZTableName = Nothing
        '
        'rbMale
        '
        Me.rbMale.BackColor = System.Drawing.Color.Transparent
        Me.rbMale.Location = New System.Drawing.Point(112, 32)
        Me.rbMale.Name = "rbMale"
        Me.rbMale.Size = New System.Drawing.Size(64, 24)
        Me.rbMale.TabIndex = 63
        Me.rbMale.Text = "Male"
        Me.rbMale.UseVisualStyleBackColor = False
        Me.rbMale.ZCheckedColor = 0
        Me.rbMale.ZColumnName = Nothing
        Me.rbMale.ZControlId = 0
        Me.rbMale.ZDatabaseValue = Nothing
        Me.rbMale.ZFamily = 0
        Me.rbMale.ZIsKey = False
        Me.rbMale.ZSaveValue = Nothing
        Me.rbMale.ZTableName = Nothing
        '
        'rbFemale
        '
        Me.rbFemale.BackColor = System.Drawing.Color.Transparent
        Me.rbFemale.Location = New System.Drawing.Point(192, 32)
        Me.rbFemale.Name = "rbFemale"
        Me.rbFemale.Size = New System.Drawing.Size(80, 24)
        Me.rbFemale.TabIndex = 62
        Me.rbFemale.Text = "Female"
        Me.rbFemale.UseVisualStyleBackColor = False
        Me.rbFemale.ZCheckedColor = 0
        Me.rbFemale.ZColumnName = Nothing
        Me.rbFemale.ZControlId = 0
        Me.rbFemale.ZDatabaseValue = Nothing
        Me.rbFemale.ZFamily = 0
        Me.rbFemale.ZIsKey = False
        Me.rbFemale.ZSaveValue = Nothing
        Me.rbFemale.ZTableName = Nothing
        '
        'cmbRace
        '
        Me.cmbRace.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRace.Location = New System.Drawing.Point(112, 112)
        Me.cmbRace.Name = "cmbRace"
        Me.cmbRace.Size = New System.Drawing.Size(184, 26)
        Me.cmbRace.TabIndex = 61
        Me.cmbRace.ZColumnName = "status"
        Me.cmbRace.ZComboBoxId = 34
        Me.cmbRace.ZControlId = 0
        Me.cmbRace.ZDataType = Nothing
        Me.cmbRace.ZIsKey = False
        Me.cmbRace.ZTableName = Nothing
        '
        'cmbEthnicity
        '
        Me.cmbEthnicity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEthnicity.Location = New System.Drawing.Point(112, 152)
        Me.cmbEthnicity.Name = "cmbEthnicity"
        Me.cmbEthnicity.Size = New System.Drawing.Size(184, 26)
        Me.cmbEthnicity.TabIndex = 60
        Me.cmbEthnicity.ZColumnName = "status"
        Me.cmbEthnicity.ZComboBoxId = 35
        Me.cmbEthnicity.ZControlId = 0
        Me.cmbEthnicity.ZDataType = Nothing
        Me.cmbEthnicity.ZIsKey = False
        Me.cmbEthnicity.ZTableName = Nothing
        '
        'cmbLanguage
        '
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguage.Location = New System.Drawing.Point(112, 192)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(184, 26)
        Me.cmbLanguage.TabIndex = 59
        Me.cmbLanguage.ZColumnName = "status"
        Me.cmbLanguage.ZComboBoxId = 36
        Me.cmbLanguage.ZControlId = 0
        Me.cmbLanguage.ZDataType = Nothing
        Me.cmbLanguage.ZIsKey = False
        Me.cmbLanguage.ZTableName = Nothing
        '
        'SwLabel16
        '
        Me.SwLabel16.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel16.Location = New System.Drawing.Point(24, 296)
        Me.SwLabel16.Name = "SwLabel16"
        Me.SwLabel16.Size = New System.Drawing.Size(328, 39)
        Me.SwLabel16.TabIndex = 77
        Me.SwLabel16.Text = "Choose the date range for the search criteria:"
        Me.SwLabel16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel16.ZControlId = 0
        '
        'SwGroupBox3
        '
        Me.SwGroupBox3.Controls.Add(Me.cbIncludeDate)
        Me.SwGroupBox3.Controls.Add(Me.dtpFromDate)
        Me.SwGroupBox3.Controls.Add(Me.lblTo)
        Me.SwGroupBox3.Controls.Add(Me.lblFrom)
        Me.SwGroupBox3.Controls.Add(Me.dtpToDate)
        Me.SwGroupBox3.Location = New System.Drawing.Point(16, 336)
        Me.SwGroupBox3.Name = "SwGroupBox3"
        Me.SwGroupBox3.Size = New System.Drawing.Size(472, 192)
        Me.SwGroupBox3.TabIndex = 76
        Me.SwGroupBox3.TabStop = False
        Me.SwGroupBox3.Text = "Date Range"
        '
        'cbIncludeDate
        '
        Me.cbIncludeDate.BackColor = System.Drawing.Color.Transparent
        Me.cbIncludeDate.Location = New System.Drawing.Point(16, 32)
        Me.cbIncludeDate.Name = "cbIncludeDate"
        Me.cbIncludeDate.Size = New System.Drawing.Size(272, 24)
        Me.cbIncludeDate.TabIndex = 76
        Me.cbIncludeDate.Text = "Include date range in search criteria"
        Me.cbIncludeDate.UseVisualStyleBackColor = False
        Me.cbIncludeDate.ZCheckedColor = 0
        Me.cbIncludeDate.ZColumnName = "popup_contra_indications"
        Me.cbIncludeDate.ZControlId = 0
        Me.cbIncludeDate.ZDatabaseValue = Nothing
        Me.cbIncludeDate.ZIsKey = False
        Me.cbIncludeDate.ZSaveValue = "Y"
        Me.cbIncludeDate.ZTableName = Nothing
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Checked = False
        Me.dtpFromDate.Enabled = False
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(112, 64)
        Me.dtpFromDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(128, 24)
        Me.dtpFromDate.TabIndex = 75
        Me.dtpFromDate.ZColumnName = Nothing
        Me.dtpFromDate.ZControlId = 0
        Me.dtpFromDate.ZIsKey = False
        Me.dtpFromDate.ZTableName = Nothing
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Enabled = False
        Me.lblTo.Location = New System.Drawing.Point(16, 112)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(40, 24)
        Me.lblTo.TabIndex = 72
        Me.lblTo.Text = "To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTo.ZControlId = 0
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Enabled = False
        Me.lblFrom.Location = New System.Drawing.Point(16, 64)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(56, 24)
        Me.lblFrom.TabIndex = 73
        Me.lblFrom.Text = "From:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFrom.ZControlId = 0
        '
        'dtpToDate
        '
        Me.dtpToDate.Checked = False
        Me.dtpToDate.Enabled = False
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDate.Location = New System.Drawing.Point(112, 112)
        Me.dtpToDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(128, 24)
        Me.dtpToDate.TabIndex = 74
        Me.dtpToDate.ZColumnName = Nothing
        Me.dtpToDate.ZControlId = 0
        Me.dtpToDate.ZIsKey = False
        Me.dtpToDate.ZTableName = Nothing
        '
        'SwLabel5
        '
        Me.SwLabel5.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel5.Location = New System.Drawing.Point(24, 8)
        Me.SwLabel5.Name = "SwLabel5"
        Me.SwLabel5.Size = New System.Drawing.Size(456, 39)
        Me.SwLabel5.TabIndex = 66
        Me.SwLabel5.Text = "Choose gender, age, and other demographic features to be added to the search crite" & _
            "ria:"
        Me.SwLabel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel5.ZControlId = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.fgQueryCodes)
        Me.TabPage3.Controls.Add(Me.fgAvailableCodes)
        Me.TabPage3.Controls.Add(Me.lblSelectedCodes)
        Me.TabPage3.Controls.Add(Me.btnAdd)
        Me.TabPage3.Controls.Add(Me.gbCriteria)
        Me.TabPage3.Controls.Add(Me.SwLabel12)
        Me.TabPage3.Controls.Add(Me.btnRemove)
        Me.TabPage3.Location = New System.Drawing.Point(4, 27)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(890, 533)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Condition"
        '
        'fgQueryCodes
        '
        Me.fgQueryCodes.ColumnInfo = resources.GetString("fgQueryCodes.ColumnInfo")
        Me.fgQueryCodes.ExtendLastCol = True
        Me.fgQueryCodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgQueryCodes.Location = New System.Drawing.Point(464, 152)
        Me.fgQueryCodes.Name = "fgQueryCodes"
        Me.fgQueryCodes.Rows.Count = 1
        Me.fgQueryCodes.Rows.DefaultSize = 25
        Me.fgQueryCodes.Size = New System.Drawing.Size(424, 376)
        Me.fgQueryCodes.StyleInfo = resources.GetString("fgQueryCodes.StyleInfo")
        Me.fgQueryCodes.TabIndex = 39
        '
        'fgAvailableCodes
        '
        Me.fgAvailableCodes.ColumnInfo = resources.GetString("fgAvailableCodes.ColumnInfo")
        Me.fgAvailableCodes.ExtendLastCol = True
        Me.fgAvailableCodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgAvailableCodes.Location = New System.Drawing.Point(0, 152)
        Me.fgAvailableCodes.Name = "fgAvailableCodes"
        Me.fgAvailableCodes.Rows.Count = 1
        Me.fgAvailableCodes.Rows.DefaultSize = 25
        Me.fgAvailableCodes.Size = New System.Drawing.Size(416, 376)
        Me.fgAvailableCodes.StyleInfo = resources.GetString("fgAvailableCodes.StyleInfo")
        Me.fgAvailableCodes.TabIndex = 38
        '
        'lblSelectedCodes
        '
        Me.lblSelectedCodes.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectedCodes.Location = New System.Drawing.Point(472, 136)
        Me.lblSelectedCodes.Name = "lblSelectedCodes"
        Me.lblSelectedCodes.Size = New System.Drawing.Size(328, 16)
        Me.lblSelectedCodes.TabIndex = 37
        Me.lblSelectedCodes.Text = "Selected Codes"
        Me.lblSelectedCodes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSelectedCodes.ZControlId = 0
        '
        'btnAdd
        '
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(424, 344)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(32, 48)
        Me.btnAdd.TabIndex = 40
        Me.btnAdd.ZControlId = 0
        '
        'gbCriteria
        '
        Me.gbCriteria.Controls.Add(Me.cmbCategories)
        Me.gbCriteria.Controls.Add(Me.txtIcdCode)
        Me.gbCriteria.Controls.Add(Me.SwLabel9)
        Me.gbCriteria.Controls.Add(Me.txtContains)
        Me.gbCriteria.Controls.Add(Me.SwLabel10)
        Me.gbCriteria.Controls.Add(Me.SwLabel11)
        Me.gbCriteria.Location = New System.Drawing.Point(0, 8)
        Me.gbCriteria.Name = "gbCriteria"
        Me.gbCriteria.Size = New System.Drawing.Size(888, 120)
        Me.gbCriteria.TabIndex = 36
        Me.gbCriteria.TabStop = False
        Me.gbCriteria.Text = "Condition"
        '
        'cmbCategories
        '
        Me.cmbCategories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategories.Location = New System.Drawing.Point(112, 24)
        Me.cmbCategories.Name = "cmbCategories"
        Me.cmbCategories.Size = New System.Drawing.Size(360, 26)
        Me.cmbCategories.TabIndex = 1
        Me.cmbCategories.ZColumnName = Nothing
        Me.cmbCategories.ZComboBoxId = 0
        Me.cmbCategories.ZControlId = 0
        Me.cmbCategories.ZDataType = Nothing
        Me.cmbCategories.ZIsKey = False
        Me.cmbCategories.ZTableName = Nothing
        '
        'txtIcdCode
        '
        Me.txtIcdCode.BackColor = System.Drawing.SystemColors.Window
        Me.txtIcdCode.Location = New System.Drawing.Point(112, 88)
        Me.txtIcdCode.Name = "txtIcdCode"
        Me.txtIcdCode.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtIcdCode.Size = New System.Drawing.Size(96, 24)
        Me.txtIcdCode.TabIndex = 5
        Me.txtIcdCode.Z_Val_FieldReference = Nothing
        Me.txtIcdCode.Z_Val_MaskEdit = ""
        Me.txtIcdCode.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtIcdCode.Z_Val_Required = False
        Me.txtIcdCode.Z_Val_ShowErrorIcon = False
        Me.txtIcdCode.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Letters
        Me.txtIcdCode.Z_Val_ValidText = Nothing
        Me.txtIcdCode.ZColumnName = ""
        Me.txtIcdCode.ZControlId = 0
        Me.txtIcdCode.ZDataType = Nothing
        Me.txtIcdCode.ZIsKey = False
        Me.txtIcdCode.ZNotesMiscKey = False
        Me.txtIcdCode.ZScreenPartId = 0
        Me.txtIcdCode.ZTableName = Nothing
        '
        'SwLabel9
        '
        Me.SwLabel9.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel9.Location = New System.Drawing.Point(8, 88)
        Me.SwLabel9.Name = "SwLabel9"
        Me.SwLabel9.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel9.TabIndex = 4
        Me.SwLabel9.Text = "ICD Code:"
        Me.SwLabel9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel9.ZControlId = 0
        '
        'txtContains
        '
        Me.txtContains.BackColor = System.Drawing.SystemColors.Window
        Me.txtContains.Location = New System.Drawing.Point(112, 56)
        Me.txtContains.Name = "txtContains"
        Me.txtContains.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtContains.Size = New System.Drawing.Size(360, 24)
        Me.txtContains.TabIndex = 3
        Me.txtContains.Z_Val_FieldReference = Nothing
        Me.txtContains.Z_Val_MaskEdit = ""
        Me.txtContains.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtContains.Z_Val_Required = False
        Me.txtContains.Z_Val_ShowErrorIcon = False
        Me.txtContains.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Letters
        Me.txtContains.Z_Val_ValidText = Nothing
        Me.txtContains.ZColumnName = ""
        Me.txtContains.ZControlId = 0
        Me.txtContains.ZDataType = Nothing
        Me.txtContains.ZIsKey = False
        Me.txtContains.ZNotesMiscKey = False
        Me.txtContains.ZScreenPartId = 0
        Me.txtContains.ZTableName = Nothing
        '
        'SwLabel10
        '
        Me.SwLabel10.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel10.Location = New System.Drawing.Point(8, 56)
        Me.SwLabel10.Name = "SwLabel10"
        Me.SwLabel10.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel10.TabIndex = 2
        Me.SwLabel10.Text = "Contains:"
        Me.SwLabel10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel10.ZControlId = 0
        '
        'SwLabel11
        '
        Me.SwLabel11.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel11.Location = New System.Drawing.Point(8, 24)
        Me.SwLabel11.Name = "SwLabel11"
        Me.SwLabel11.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel11.TabIndex = 0
        Me.SwLabel11.Text = "Category:"
        Me.SwLabel11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel11.ZControlId = 0
        '
        'SwLabel12
        '
        Me.SwLabel12.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel12.Location = New System.Drawing.Point(0, 136)
        Me.SwLabel12.Name = "SwLabel12"
        Me.SwLabel12.Size = New System.Drawing.Size(120, 16)
        Me.SwLabel12.TabIndex = 34
        Me.SwLabel12.Text = "Available Codes:"
        Me.SwLabel12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel12.ZControlId = 0
        '
        'btnRemove
        '
        Me.btnRemove.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.Location = New System.Drawing.Point(424, 288)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(32, 48)
        Me.btnRemove.TabIndex = 35
        Me.btnRemove.ZControlId = 0
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.SwGroupBox2)
        Me.TabPage4.Controls.Add(Me.SwGroupBox1)
        Me.TabPage4.Controls.Add(Me.SwLabel6)
        Me.TabPage4.Location = New System.Drawing.Point(4, 27)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(890, 533)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Medications and Laboratory "
        '
        'SwGroupBox2
        '
        Me.SwGroupBox2.Controls.Add(Me.pbRemove)
        Me.SwGroupBox2.Controls.Add(Me.pbAdd)
        Me.SwGroupBox2.Controls.Add(Me.SwLabel13)
        Me.SwGroupBox2.Controls.Add(Me.txtResultValue)
        Me.SwGroupBox2.Controls.Add(Me.cmbLogicalValueExpression)
        Me.SwGroupBox2.Controls.Add(Me.rbOr)
        Me.SwGroupBox2.Controls.Add(Me.rbAnd)
        Me.SwGroupBox2.Controls.Add(Me.lvLabResultSearch)
        Me.SwGroupBox2.Controls.Add(Me.SwLabel8)
        Me.SwGroupBox2.Controls.Add(Me.cmbTestName)
        Me.SwGroupBox2.Controls.Add(Me.SwLabel7)
        Me.SwGroupBox2.Location = New System.Drawing.Point(0, 112)
        Me.SwGroupBox2.Name = "SwGroupBox2"
        Me.SwGroupBox2.Size = New System.Drawing.Size(888, 424)
        Me.SwGroupBox2.TabIndex = 71
        Me.SwGroupBox2.TabStop = False
        Me.SwGroupBox2.Text = "Lab Results"
        '
        'pbRemove
        '
        Me.pbRemove.Location = New System.Drawing.Point(464, 120)
        Me.pbRemove.Name = "pbRemove"
        Me.pbRemove.Size = New System.Drawing.Size(75, 23)
        Me.pbRemove.TabIndex = 78
        Me.pbRemove.Text = "Remove"
        Me.pbRemove.ZControlId = 0
        '
        'pbAdd
        '
        Me.pbAdd.Location = New System.Drawing.Point(360, 120)
        Me.pbAdd.Name = "pbAdd"
        Me.pbAdd.Size = New System.Drawing.Size(75, 23)
        Me.pbAdd.TabIndex = 77
        Me.pbAdd.Text = "Add"
        Me.pbAdd.ZControlId = 0
        '
        'SwLabel13
        '
        Me.SwLabel13.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel13.Location = New System.Drawing.Point(24, 56)
        Me.SwLabel13.Name = "SwLabel13"
        Me.SwLabel13.Size = New System.Drawing.Size(72, 23)
        Me.SwLabel13.TabIndex = 76
        Me.SwLabel13.Text = "Measure:"
        Me.SwLabel13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel13.ZControlId = 0
        '
        'txtResultValue
        '
        Me.txtResultValue.Location = New System.Drawing.Point(104, 88)
        Me.txtResultValue.MaxLength = 8
        Me.txtResultValue.Name = "txtResultValue"
        Me.txtResultValue.Size = New System.Drawing.Size(208, 24)
        Me.txtResultValue.TabIndex = 75
        Me.txtResultValue.Z_Val_FieldReference = Nothing
        Me.txtResultValue.Z_Val_MaskEdit = ""
        Me.txtResultValue.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtResultValue.Z_Val_Required = False
        Me.txtResultValue.Z_Val_ShowErrorIcon = False
        Me.txtResultValue.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtResultValue.Z_Val_ValidText = Nothing
        Me.txtResultValue.ZColumnName = "phone_1"
        Me.txtResultValue.ZControlId = 0
        Me.txtResultValue.ZDataType = Nothing
        Me.txtResultValue.ZIsKey = False
        Me.txtResultValue.ZNotesMiscKey = False
        Me.txtResultValue.ZScreenPartId = 0
        Me.txtResultValue.ZTableName = Nothing
        '
        'cmbLogicalValueExpression
        '
        Me.cmbLogicalValueExpression.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLogicalValueExpression.Items.AddRange(New Object() {">", "<"})
        Me.cmbLogicalValueExpression.Location = New System.Drawing.Point(104, 56)
        Me.cmbLogicalValueExpression.Name = "cmbLogicalValueExpression"
        Me.cmbLogicalValueExpression.Size = New System.Drawing.Size(72, 26)
        Me.cmbLogicalValueExpression.TabIndex = 74
        Me.cmbLogicalValueExpression.ZColumnName = "status"
        Me.cmbLogicalValueExpression.ZComboBoxId = -9
        Me.cmbLogicalValueExpression.ZControlId = 0
        Me.cmbLogicalValueExpression.ZDataType = Nothing
        Me.cmbLogicalValueExpression.ZIsKey = False
        Me.cmbLogicalValueExpression.ZTableName = Nothing
        '
        'rbOr
        '
        Me.rbOr.BackColor = System.Drawing.Color.Transparent
        Me.rbOr.Location = New System.Drawing.Point(216, 120)
        Me.rbOr.Name = "rbOr"
        Me.rbOr.Size = New System.Drawing.Size(48, 24)
        Me.rbOr.TabIndex = 73
        Me.rbOr.Text = "Or"
        Me.rbOr.UseVisualStyleBackColor = False
        Me.rbOr.ZCheckedColor = 0
        Me.rbOr.ZColumnName = Nothing
        Me.rbOr.ZControlId = 0
        Me.rbOr.ZDatabaseValue = Nothing
        Me.rbOr.ZFamily = 0
        Me.rbOr.ZIsKey = False
        Me.rbOr.ZSaveValue = Nothing
        Me.rbOr.ZTableName = Nothing
        '
        'rbAnd
        '
        Me.rbAnd.BackColor = System.Drawing.Color.Transparent
        Me.rbAnd.Location = New System.Drawing.Point(128, 120)
        Me.rbAnd.Name = "rbAnd"
        Me.rbAnd.Size = New System.Drawing.Size(56, 24)
        Me.rbAnd.TabIndex = 72
        Me.rbAnd.Text = "And"
        Me.rbAnd.UseVisualStyleBackColor = False
        Me.rbAnd.ZCheckedColor = 0
        Me.rbAnd.ZColumnName = Nothing
        Me.rbAnd.ZControlId = 0
        Me.rbAnd.ZDatabaseValue = Nothing
        Me.rbAnd.ZFamily = 0
        Me.rbAnd.ZIsKey = False
        Me.rbAnd.ZSaveValue = Nothing
        Me.rbAnd.ZTableName = Nothing
        '
        'lvLabResultSearch
        '
        Me.lvLabResultSearch.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader13, Me.ColumnHeader7, Me.ColumnHeader14})
        Me.lvLabResultSearch.FullRowSelect = True
        Me.lvLabResultSearch.GridLines = True
        Me.lvLabResultSearch.HideSelection = False
        Me.lvLabResultSearch.Location = New System.Drawing.Point(24, 144)
        Me.lvLabResultSearch.MultiSelect = False
        Me.lvLabResultSearch.Name = "lvLabResultSearch"
        Me.lvLabResultSearch.Size = New System.Drawing.Size(576, 272)
        Me.lvLabResultSearch.TabIndex = 66
        Me.lvLabResultSearch.UseCompatibleStateImageBehavior = False
        Me.lvLabResultSearch.View = System.Windows.Forms.View.Details
        Me.lvLabResultSearch.ZAllowDelete = False
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Text = "Name"
        Me.ColumnHeader13.Width = 258
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = ""
        Me.ColumnHeader7.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ColumnHeader14
        '
        Me.ColumnHeader14.Text = "Value"
        Me.ColumnHeader14.Width = 250
        '
        'SwLabel8
        '
        Me.SwLabel8.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel8.Location = New System.Drawing.Point(24, 88)
        Me.SwLabel8.Name = "SwLabel8"
        Me.SwLabel8.Size = New System.Drawing.Size(56, 23)
        Me.SwLabel8.TabIndex = 59
        Me.SwLabel8.Text = "Value:"
        Me.SwLabel8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel8.ZControlId = 0
        '
        'cmbTestName
        '
        Me.cmbTestName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTestName.Location = New System.Drawing.Point(104, 24)
        Me.cmbTestName.MaxDropDownItems = 50
        Me.cmbTestName.Name = "cmbTestName"
        Me.cmbTestName.Size = New System.Drawing.Size(272, 26)
        Me.cmbTestName.TabIndex = 63
        Me.cmbTestName.ZColumnName = "status"
        Me.cmbTestName.ZComboBoxId = 33
        Me.cmbTestName.ZControlId = 0
        Me.cmbTestName.ZDataType = Nothing
        Me.cmbTestName.ZIsKey = False
        Me.cmbTestName.ZTableName = Nothing
        '
        'SwLabel7
        '
        Me.SwLabel7.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel7.Location = New System.Drawing.Point(24, 24)
        Me.SwLabel7.Name = "SwLabel7"
        Me.SwLabel7.Size = New System.Drawing.Size(56, 23)
        Me.SwLabel7.TabIndex = 58
        Me.SwLabel7.Text = "Name:"
        Me.SwLabel7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel7.ZControlId = 0
        '
        'SwGroupBox1
        '
        Me.SwGroupBox1.Controls.Add(Me.rbHasNot)
        Me.SwGroupBox1.Controls.Add(Me.rbHas)
        Me.SwGroupBox1.Controls.Add(Me.cmbMedications)
        Me.SwGroupBox1.Location = New System.Drawing.Point(0, 56)
        Me.SwGroupBox1.Name = "SwGroupBox1"
        Me.SwGroupBox1.Size = New System.Drawing.Size(888, 56)
        Me.SwGroupBox1.TabIndex = 70
        Me.SwGroupBox1.TabStop = False
        Me.SwGroupBox1.Text = "Medications"
        '
        'rbHasNot
        '
        Me.rbHasNot.BackColor = System.Drawing.Color.Transparent
        Me.rbHasNot.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbHasNot.Location = New System.Drawing.Point(504, 24)
        Me.rbHasNot.Name = "rbHasNot"
        Me.rbHasNot.Size = New System.Drawing.Size(160, 24)
        Me.rbHasNot.TabIndex = 75
        Me.rbHasNot.Text = "Has NOT Received"
        Me.rbHasNot.UseVisualStyleBackColor = False
        Me.rbHasNot.ZCheckedColor = 0
        Me.rbHasNot.ZColumnName = Nothing
        Me.rbHasNot.ZControlId = 0
        Me.rbHasNot.ZDatabaseValue = Nothing
        Me.rbHasNot.ZFamily = 0
        Me.rbHasNot.ZIsKey = False
        Me.rbHasNot.ZSaveValue = Nothing
        Me.rbHasNot.ZTableName = Nothing
        '
        'rbHas
        '
        Me.rbHas.BackColor = System.Drawing.Color.Transparent
        Me.rbHas.Location = New System.Drawing.Point(360, 24)
        Me.rbHas.Name = "rbHas"
        Me.rbHas.Size = New System.Drawing.Size(120, 24)
        Me.rbHas.TabIndex = 74
        Me.rbHas.Text = "Has Received"
        Me.rbHas.UseVisualStyleBackColor = False
        Me.rbHas.ZCheckedColor = 0
        Me.rbHas.ZColumnName = Nothing
        Me.rbHas.ZControlId = 0
        Me.rbHas.ZDatabaseValue = Nothing
        Me.rbHas.ZFamily = 0
        Me.rbHas.ZIsKey = False
        Me.rbHas.ZSaveValue = Nothing
        Me.rbHas.ZTableName = Nothing
        '
        'cmbMedications
        '
        Me.cmbMedications.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMedications.Location = New System.Drawing.Point(24, 24)
        Me.cmbMedications.Name = "cmbMedications"
        Me.cmbMedications.Size = New System.Drawing.Size(296, 26)
        Me.cmbMedications.TabIndex = 62
        Me.cmbMedications.ZColumnName = "status"
        Me.cmbMedications.ZComboBoxId = 32
        Me.cmbMedications.ZControlId = 0
        Me.cmbMedications.ZDataType = Nothing
        Me.cmbMedications.ZIsKey = False
        Me.cmbMedications.ZTableName = Nothing
        '
        'SwLabel6
        '
        Me.SwLabel6.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel6.Location = New System.Drawing.Point(24, 8)
        Me.SwLabel6.Name = "SwLabel6"
        Me.SwLabel6.Size = New System.Drawing.Size(480, 39)
        Me.SwLabel6.TabIndex = 67
        Me.SwLabel6.Text = "Choose medications and lab results to be added to the search criteria:"
        Me.SwLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel6.ZControlId = 0
        '
        'pbSearch
        '
        Me.pbSearch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbSearch.Location = New System.Drawing.Point(8, 112)
        Me.pbSearch.Name = "pbSearch"
        Me.pbSearch.Size = New System.Drawing.Size(64, 64)
        Me.pbSearch.TabIndex = 9
        Me.pbSearch.Text = "Search"
        Me.pbSearch.ZControlId = 0
        '
        'pbClearSearch
        '
        Me.pbClearSearch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbClearSearch.Location = New System.Drawing.Point(8, 208)
        Me.pbClearSearch.Name = "pbClearSearch"
        Me.pbClearSearch.Size = New System.Drawing.Size(64, 64)
        Me.pbClearSearch.TabIndex = 10
        Me.pbClearSearch.Text = "Clear Search"
        Me.pbClearSearch.ZControlId = 0
        '
        'pbPrint
        '
        Me.pbPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbPrint.Location = New System.Drawing.Point(8, 304)
        Me.pbPrint.Name = "pbPrint"
        Me.pbPrint.Size = New System.Drawing.Size(64, 64)
        Me.pbPrint.TabIndex = 11
        Me.pbPrint.Text = "Print"
        Me.pbPrint.ZControlId = 0
        '
        'GeneratePatientLists
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(978, 564)
        Me.Controls.Add(Me.tbGeneratePatientList)
        Me.Name = "GeneratePatientLists"
        Me.Text = "Generate Patient Lists"
        Me.ZScreenId = 217
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.tbGeneratePatientList, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbGeneratePatientList.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.SwGroupBox4.ResumeLayout(False)
        Me.SwGroupBox4.PerformLayout()
        Me.SwGroupBox3.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        CType(Me.fgQueryCodes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgAvailableCodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCriteria.ResumeLayout(False)
        Me.gbCriteria.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.SwGroupBox2.ResumeLayout(False)
        Me.SwGroupBox2.PerformLayout()
        Me.SwGroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
