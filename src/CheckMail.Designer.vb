<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckMail
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents pbSaveFiles As melralin.solutions.swWindowControls.swButtonGeneric
	Friend WithEvents pbCheckMail As melralin.solutions.swWindowControls.swButtonGeneric
	Friend WithEvents fgMail As C1.Win.C1FlexGrid.C1FlexGrid
	Friend WithEvents txtEMBody As melralin.solutions.swWindowControls.swTextBox
	Friend WithEvents lblBody As melralin.solutions.swWindowControls.swLabel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.pbSaveFiles = New melralin.solutions.swWindowControls.swButtonGeneric
		Me.pbCheckMail = New melralin.solutions.swWindowControls.swButtonGeneric
		Me.fgMail = New C1.Win.C1FlexGrid.C1FlexGrid
		Me.txtEMBody = New melralin.solutions.swWindowControls.swTextBox
		Me.lblBody = New melralin.solutions.swWindowControls.swLabel
		Me.pnlStandard.SuspendLayout()
		CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.fgMail, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.pnlStandard.Controls.Add(Me.pbCheckMail)
		Me.pnlStandard.Controls.Add(Me.pbSaveFiles)
		Me.pnlStandard.Name = "pnlStandard"
		Me.pnlStandard.Size = New System.Drawing.Size(80, 531)
		Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
		Me.pnlStandard.Controls.SetChildIndex(Me.pbSaveFiles, 0)
		Me.pnlStandard.Controls.SetChildIndex(Me.pbCheckMail, 0)
		Me.swButtonClose.Name = "swButtonClose"
		Me.pbSaveFiles.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.pbSaveFiles.Location = New System.Drawing.Point(8, 206)
		Me.pbSaveFiles.Name = "pbSaveFiles"
		Me.pbSaveFiles.TabIndex = 42
		Me.pbSaveFiles.Text = "Save Files"
		Me.pbCheckMail.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.pbCheckMail.Location = New System.Drawing.Point(9, 115)
		Me.pbCheckMail.Name = "pbCheckMail"
		Me.pbCheckMail.TabIndex = 43
		Me.pbCheckMail.Text = "Check Mail"
		Me.fgMail.AllowEditing = False
		Me.fgMail.BackColor = System.Drawing.SystemColors.Window
		Me.fgMail.ColumnInfo = "3,0,0,0,0,115,Columns:0{Width:211;Name:""report_dt"";Caption:""Date"";DataType:System" & _
		".String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:257;Name:""report_filename"";Caption:""From"";DataType:System.String;TextAl" & _
		"ign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:200;Name:""report_description"";Caption:""Subject"";TextAlign:LeftCent" & _
		"er;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
		Me.fgMail.ExtendLastCol = True
		Me.fgMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fgMail.ForeColor = System.Drawing.SystemColors.WindowText
		Me.fgMail.Location = New System.Drawing.Point(88, 6)
		Me.fgMail.Name = "fgMail"
		Me.fgMail.Rows.Count = 1
		Me.fgMail.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
		Me.fgMail.Size = New System.Drawing.Size(938, 341)
		Me.fgMail.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Microsoft Sans Serif, 12pt;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;ForeColor" & _
		":ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackColor:Highlight;Fo" & _
		"reColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:White;Border:Flat,1,Contro" & _
		"lDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlD" & _
		"arkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackCol" & _
		"or:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
		"al4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal5{BackColor:ControlDarkDark;ForeColor:Whi" & _
		"te;}" & Global.Microsoft.VisualBasic.ChrW(9) & "")
		Me.fgMail.TabIndex = 11
		Me.txtEMBody.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtEMBody.Location = New System.Drawing.Point(90, 383)
		Me.txtEMBody.MaxLength = 2000
		Me.txtEMBody.Multiline = True
		Me.txtEMBody.Name = "txtEMBody"
		Me.txtEMBody.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtEMBody.Size = New System.Drawing.Size(937, 139)
		Me.txtEMBody.TabIndex = 28
		Me.txtEMBody.Text = ""
		Me.txtEMBody.Z_Val_FieldReference = Nothing
		Me.txtEMBody.Z_Val_MaskEdit = ""
		Me.txtEMBody.Z_Val_RegExPattern = Global.Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
		Me.txtEMBody.Z_Val_Required = False
		Me.txtEMBody.Z_Val_ShowErrorIcon = False
		Me.txtEMBody.Z_Val_ValidationMode = Global.Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
		Me.txtEMBody.Z_Val_ValidText = Nothing
		Me.txtEMBody.ZColumnName = ""
		Me.txtEMBody.ZControlId = 1
		Me.txtEMBody.ZDataType = Nothing
		Me.txtEMBody.ZIsKey = False
		Me.txtEMBody.ZNotesMiscKey = False
		Me.txtEMBody.ZScreenPartId = 0
		Me.txtEMBody.ZTableName = Nothing
		Me.lblBody.BackColor = System.Drawing.Color.Transparent
		Me.lblBody.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblBody.Location = New System.Drawing.Point(93, 349)
		Me.lblBody.Name = "lblBody"
		Me.lblBody.Size = New System.Drawing.Size(72, 31)
		Me.lblBody.TabIndex = 36
		Me.lblBody.Text = "Message:"
		Me.lblBody.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(1038, 531)
		Me.Controls.Add(Me.lblBody)
		Me.Controls.Add(Me.txtEMBody)
		Me.Controls.Add(Me.fgMail)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(275, 225)
		Me.Name = "CheckMail"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "SocketTools CheckMail Example"
		Me.Controls.SetChildIndex(Me.pnlStandard, 0)
		Me.Controls.SetChildIndex(Me.fgMail, 0)
		Me.Controls.SetChildIndex(Me.txtEMBody, 0)
		Me.Controls.SetChildIndex(Me.lblBody, 0)
		Me.pnlStandard.ResumeLayout(False)
		CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.fgMail, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
