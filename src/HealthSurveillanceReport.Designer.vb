<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HealthSurveillanceReport
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cmbCategories As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel5 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel2 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtContains As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents SwLabel3 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtIcdCode As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents gbCriteria As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents fgAvailableCodes As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents fgQueryCodes As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnRemove As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents btnAdd As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents lblSelectedCodes As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents pbRun As System.Windows.Forms.Button
    Friend WithEvents dtpFromDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents dtpToDate As Melralin.Solutions.swWindowControls.swDateTimePicker

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(HealthSurveillanceReport))
        Me.cmbCategories = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel5 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtContains = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtIcdCode = New Melralin.Solutions.swWindowControls.swTextBox
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel
        Me.gbCriteria = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.dtpFromDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.dtpToDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.lblFrom = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblSelectedCodes = New Melralin.Solutions.swWindowControls.swLabel
        Me.fgAvailableCodes = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.fgQueryCodes = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.pbRun = New System.Windows.Forms.Button
        Me.btnRemove = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btnAdd = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCriteria.SuspendLayout()
        CType(Me.fgAvailableCodes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgQueryCodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'swButtonClose
        '
        Me.swButtonClose.Name = "swButtonClose"
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbRun)
        Me.pnlStandard.Name = "pnlStandard"
        Me.pnlStandard.Size = New System.Drawing.Size(80, 584)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbRun, 0)
        '
        'cmbCategories
        '
        Me.cmbCategories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategories.Location = New System.Drawing.Point(104, 56)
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
        'SwLabel5
        '
        Me.SwLabel5.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel5.Location = New System.Drawing.Point(88, 176)
        Me.SwLabel5.Name = "SwLabel5"
        Me.SwLabel5.Size = New System.Drawing.Size(128, 16)
        Me.SwLabel5.TabIndex = 6
        Me.SwLabel5.Text = "Available Codes:"
        Me.SwLabel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(0, 56)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel1.TabIndex = 0
        Me.SwLabel1.Text = "Category:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(0, 96)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel2.TabIndex = 2
        Me.SwLabel2.Text = "Contains:"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtContains
        '
        Me.txtContains.BackColor = System.Drawing.SystemColors.Window
        Me.txtContains.Location = New System.Drawing.Point(104, 96)
        Me.txtContains.Name = "txtContains"
        Me.txtContains.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtContains.Size = New System.Drawing.Size(360, 24)
        Me.txtContains.TabIndex = 3
        Me.txtContains.Text = ""
        Me.txtContains.Z_Val_FieldReference = Nothing
        Me.txtContains.Z_Val_MaskEdit = ""
        Me.txtContains.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtContains.Z_Val_Required = False
        Me.txtContains.Z_Val_ShowErrorIcon = False
        Me.txtContains.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtContains.Z_Val_ValidText = Nothing
        Me.txtContains.ZColumnName = ""
        Me.txtContains.ZControlId = 0
        Me.txtContains.ZDataType = Nothing
        Me.txtContains.ZIsKey = False
        Me.txtContains.ZNotesMiscKey = False
        Me.txtContains.ZScreenPartId = 0
        Me.txtContains.ZTableName = Nothing
        '
        'txtIcdCode
        '
        Me.txtIcdCode.BackColor = System.Drawing.SystemColors.Window
        Me.txtIcdCode.Location = New System.Drawing.Point(104, 128)
        Me.txtIcdCode.Name = "txtIcdCode"
        Me.txtIcdCode.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtIcdCode.Size = New System.Drawing.Size(96, 24)
        Me.txtIcdCode.TabIndex = 5
        Me.txtIcdCode.Text = ""
        Me.txtIcdCode.Z_Val_FieldReference = Nothing
        Me.txtIcdCode.Z_Val_MaskEdit = ""
        Me.txtIcdCode.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtIcdCode.Z_Val_Required = False
        Me.txtIcdCode.Z_Val_ShowErrorIcon = False
        Me.txtIcdCode.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtIcdCode.Z_Val_ValidText = Nothing
        Me.txtIcdCode.ZColumnName = ""
        Me.txtIcdCode.ZControlId = 0
        Me.txtIcdCode.ZDataType = Nothing
        Me.txtIcdCode.ZIsKey = False
        Me.txtIcdCode.ZNotesMiscKey = False
        Me.txtIcdCode.ZScreenPartId = 0
        Me.txtIcdCode.ZTableName = Nothing
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Location = New System.Drawing.Point(0, 128)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel3.TabIndex = 4
        Me.SwLabel3.Text = "ICD Code:"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbCriteria
        '
        Me.gbCriteria.Controls.Add(Me.dtpFromDate)
        Me.gbCriteria.Controls.Add(Me.dtpToDate)
        Me.gbCriteria.Controls.Add(Me.lblFrom)
        Me.gbCriteria.Controls.Add(Me.lblTo)
        Me.gbCriteria.Controls.Add(Me.cmbCategories)
        Me.gbCriteria.Controls.Add(Me.txtIcdCode)
        Me.gbCriteria.Controls.Add(Me.SwLabel3)
        Me.gbCriteria.Controls.Add(Me.txtContains)
        Me.gbCriteria.Controls.Add(Me.SwLabel2)
        Me.gbCriteria.Controls.Add(Me.SwLabel1)
        Me.gbCriteria.Location = New System.Drawing.Point(88, 0)
        Me.gbCriteria.Name = "gbCriteria"
        Me.gbCriteria.Size = New System.Drawing.Size(880, 160)
        Me.gbCriteria.TabIndex = 28
        Me.gbCriteria.TabStop = False
        Me.gbCriteria.Text = "Criteria"
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Checked = False
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(104, 24)
        Me.dtpFromDate.MaxDate = New Date(2120, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.MinDate = New Date(1975, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(128, 24)
        Me.dtpFromDate.TabIndex = 10
        Me.dtpFromDate.ZColumnName = Nothing
        Me.dtpFromDate.ZControlId = 0
        Me.dtpFromDate.ZIsKey = False
        Me.dtpFromDate.ZTableName = Nothing
        '
        'dtpToDate
        '
        Me.dtpToDate.Checked = False
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDate.Location = New System.Drawing.Point(336, 24)
        Me.dtpToDate.MaxDate = New Date(2120, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.MinDate = New Date(1975, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(128, 24)
        Me.dtpToDate.TabIndex = 9
        Me.dtpToDate.ZColumnName = Nothing
        Me.dtpToDate.ZControlId = 0
        Me.dtpToDate.ZIsKey = False
        Me.dtpToDate.ZTableName = Nothing
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Location = New System.Drawing.Point(0, 24)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(88, 24)
        Me.lblFrom.TabIndex = 7
        Me.lblFrom.Text = "From:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Location = New System.Drawing.Point(248, 24)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(88, 24)
        Me.lblTo.TabIndex = 6
        Me.lblTo.Text = "To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSelectedCodes
        '
        Me.lblSelectedCodes.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectedCodes.Location = New System.Drawing.Point(552, 176)
        Me.lblSelectedCodes.Name = "lblSelectedCodes"
        Me.lblSelectedCodes.Size = New System.Drawing.Size(328, 16)
        Me.lblSelectedCodes.TabIndex = 29
        Me.lblSelectedCodes.Text = "Selected Codes"
        Me.lblSelectedCodes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fgAvailableCodes
        '
        Me.fgAvailableCodes.BackColor = System.Drawing.SystemColors.Window
        Me.fgAvailableCodes.ColumnInfo = "3,1,0,0,0,115,Columns:0{Width:66;Caption:""ID"";Visible:False;DataType:System.Stri" & _
            "ng;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:73;Caption:""Code"";AllowEditing:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:200;Caption:""Descriptio" & _
            "n"";AllowEditing:False;DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.fgAvailableCodes.ExtendLastCol = True
        Me.fgAvailableCodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgAvailableCodes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.fgAvailableCodes.Location = New System.Drawing.Point(88, 200)
        Me.fgAvailableCodes.Name = "fgAvailableCodes"
        Me.fgAvailableCodes.Rows.Count = 1
        Me.fgAvailableCodes.Size = New System.Drawing.Size(416, 376)
        Me.fgAvailableCodes.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Microsoft Sans Serif, 12pt;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "GrandTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9))
        Me.fgAvailableCodes.TabIndex = 31
        '
        'fgQueryCodes
        '
        Me.fgQueryCodes.BackColor = System.Drawing.SystemColors.Window
        Me.fgQueryCodes.ColumnInfo = "3,1,0,0,0,115,Columns:0{Width:66;Caption:""ID"";Visible:False;DataType:System.Stri" & _
            "ng;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:73;Caption:""Code"";AllowEditing:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:200;Caption:""Descriptio" & _
            "n"";AllowEditing:False;DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.fgQueryCodes.ExtendLastCol = True
        Me.fgQueryCodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgQueryCodes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.fgQueryCodes.Location = New System.Drawing.Point(552, 200)
        Me.fgQueryCodes.Name = "fgQueryCodes"
        Me.fgQueryCodes.Rows.Count = 1
        Me.fgQueryCodes.Size = New System.Drawing.Size(416, 376)
        Me.fgQueryCodes.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Microsoft Sans Serif, 12pt;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "GrandTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9))
        Me.fgQueryCodes.TabIndex = 32
        '
        'pbRun
        '
        Me.pbRun.Location = New System.Drawing.Point(8, 88)
        Me.pbRun.Name = "pbRun"
        Me.pbRun.Size = New System.Drawing.Size(64, 72)
        Me.pbRun.TabIndex = 3
        Me.pbRun.Text = "Run"
        '
        'btnRemove
        '
        Me.btnRemove.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.Location = New System.Drawing.Point(512, 312)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(32, 48)
        Me.btnRemove.TabIndex = 8
        '
        'btnAdd
        '
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(512, 368)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(32, 48)
        Me.btnAdd.TabIndex = 33
        '
        'HealthSurveillanceReport
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(978, 584)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.fgQueryCodes)
        Me.Controls.Add(Me.fgAvailableCodes)
        Me.Controls.Add(Me.lblSelectedCodes)
        Me.Controls.Add(Me.gbCriteria)
        Me.Controls.Add(Me.SwLabel5)
        Me.Controls.Add(Me.btnRemove)
        Me.Name = "HealthSurveillanceReport"
        Me.Text = "Health Surveillance Reporting"
        Me.ZScreenId = 94
        Me.ZTableName = ""
        Me.Controls.SetChildIndex(Me.btnRemove, 0)
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.SwLabel5, 0)
        Me.Controls.SetChildIndex(Me.gbCriteria, 0)
        Me.Controls.SetChildIndex(Me.lblSelectedCodes, 0)
        Me.Controls.SetChildIndex(Me.fgAvailableCodes, 0)
        Me.Controls.SetChildIndex(Me.fgQueryCodes, 0)
        Me.Controls.SetChildIndex(Me.btnAdd, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCriteria.ResumeLayout(False)
        CType(Me.fgAvailableCodes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgQueryCodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
