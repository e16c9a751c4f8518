<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpenDirectEmail
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOpenDirectEmail))
        Me.btPrint = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btForward = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btReply = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.txtMsg = New Melralin.Solutions.swWindowControls.swTextBox
        Me.lbDate = New Melralin.Solutions.swWindowControls.swLabel
        Me.lbFrom = New Melralin.Solutions.swWindowControls.swLabel
        Me.lbTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.lbSubject = New Melralin.Solutions.swWindowControls.swLabel
        Me.fgAttachement = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btnOpenAttachment = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btnIncorporate = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel4 = New Melralin.Solutions.swWindowControls.swLabel
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.C1Report1 = New C1.C1Report.C1Report
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgAttachement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1Report1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.btPrint)
        Me.pnlStandard.Controls.Add(Me.btForward)
        Me.pnlStandard.Controls.Add(Me.btReply)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 516)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btReply, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btForward, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btPrint, 0)
        '
        'btPrint
        '
        Me.btPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btPrint.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btPrint.Location = New System.Drawing.Point(8, 226)
        Me.btPrint.Name = "btPrint"
        Me.btPrint.Size = New System.Drawing.Size(64, 64)
        Me.btPrint.TabIndex = 15
        Me.btPrint.Text = "Print"
        Me.btPrint.ZControlId = 0
        '
        'btForward
        '
        Me.btForward.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btForward.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btForward.Location = New System.Drawing.Point(8, 156)
        Me.btForward.Name = "btForward"
        Me.btForward.Size = New System.Drawing.Size(64, 64)
        Me.btForward.TabIndex = 14
        Me.btForward.Text = "Forward"
        Me.btForward.ZControlId = 0
        '
        'btReply
        '
        Me.btReply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btReply.Location = New System.Drawing.Point(8, 86)
        Me.btReply.Name = "btReply"
        Me.btReply.Size = New System.Drawing.Size(64, 64)
        Me.btReply.TabIndex = 13
        Me.btReply.Text = "Reply"
        Me.btReply.ZControlId = 0
        '
        'txtMsg
        '
        Me.txtMsg.Location = New System.Drawing.Point(89, 126)
        Me.txtMsg.MaxLength = 300
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.ReadOnly = True
        Me.txtMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMsg.Size = New System.Drawing.Size(550, 237)
        Me.txtMsg.TabIndex = 88
        Me.txtMsg.Z_Val_FieldReference = Nothing
        Me.txtMsg.Z_Val_MaskEdit = ""
        Me.txtMsg.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtMsg.Z_Val_Required = False
        Me.txtMsg.Z_Val_ShowErrorIcon = False
        Me.txtMsg.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtMsg.Z_Val_ValidText = Nothing
        Me.txtMsg.ZColumnName = "attachment_msg"
        Me.txtMsg.ZControlId = 0
        Me.txtMsg.ZDataType = Nothing
        Me.txtMsg.ZIsKey = False
        Me.txtMsg.ZNotesMiscKey = False
        Me.txtMsg.ZScreenPartId = 0
        Me.txtMsg.ZTableName = Nothing
        '
        'lbDate
        '
        Me.lbDate.BackColor = System.Drawing.Color.Transparent
        Me.lbDate.Location = New System.Drawing.Point(173, 3)
        Me.lbDate.Name = "lbDate"
        Me.lbDate.Size = New System.Drawing.Size(459, 18)
        Me.lbDate.TabIndex = 89
        Me.lbDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDate.ZControlId = 0
        '
        'lbFrom
        '
        Me.lbFrom.BackColor = System.Drawing.Color.Transparent
        Me.lbFrom.Location = New System.Drawing.Point(173, 27)
        Me.lbFrom.Name = "lbFrom"
        Me.lbFrom.Size = New System.Drawing.Size(459, 18)
        Me.lbFrom.TabIndex = 90
        Me.lbFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbFrom.ZControlId = 0
        '
        'lbTo
        '
        Me.lbTo.BackColor = System.Drawing.Color.Transparent
        Me.lbTo.Location = New System.Drawing.Point(173, 52)
        Me.lbTo.Name = "lbTo"
        Me.lbTo.Size = New System.Drawing.Size(459, 18)
        Me.lbTo.TabIndex = 91
        Me.lbTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTo.ZControlId = 0
        '
        'lbSubject
        '
        Me.lbSubject.BackColor = System.Drawing.Color.Transparent
        Me.lbSubject.Location = New System.Drawing.Point(173, 75)
        Me.lbSubject.Name = "lbSubject"
        Me.lbSubject.Size = New System.Drawing.Size(459, 47)
        Me.lbSubject.TabIndex = 92
        Me.lbSubject.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSubject.ZControlId = 0
        '
        'fgAttachement
        '
        Me.fgAttachement.AllowEditing = False
        Me.fgAttachement.ColumnInfo = "3,0,0,0,0,115,Columns:0{Width:524;Name:""attachment"";Caption:""Attachment"";}" & vbTab & "1{Vis" & _
            "ible:False;}" & vbTab & "2{Width:77;Name:""directory"";Caption:""directory"";Visible:False;}" & vbTab
        Me.fgAttachement.ExtendLastCol = True
        Me.fgAttachement.Location = New System.Drawing.Point(89, 410)
        Me.fgAttachement.Name = "fgAttachement"
        Me.fgAttachement.Rows.DefaultSize = 23
        Me.fgAttachement.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgAttachement.Size = New System.Drawing.Size(550, 103)
        Me.fgAttachement.StyleInfo = resources.GetString("fgAttachement.StyleInfo")
        Me.fgAttachement.TabIndex = 93
        '
        'btnOpenAttachment
        '
        Me.btnOpenAttachment.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOpenAttachment.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenAttachment.Location = New System.Drawing.Point(89, 378)
        Me.btnOpenAttachment.Name = "btnOpenAttachment"
        Me.btnOpenAttachment.Size = New System.Drawing.Size(98, 26)
        Me.btnOpenAttachment.TabIndex = 16
        Me.btnOpenAttachment.Text = "View"
        Me.btnOpenAttachment.ZControlId = 0
        '
        'btnIncorporate
        '
        Me.btnIncorporate.Enabled = False
        Me.btnIncorporate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnIncorporate.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncorporate.Location = New System.Drawing.Point(193, 378)
        Me.btnIncorporate.Name = "btnIncorporate"
        Me.btnIncorporate.Size = New System.Drawing.Size(98, 26)
        Me.btnIncorporate.TabIndex = 94
        Me.btnIncorporate.Text = "Incorporate"
        Me.btnIncorporate.ZControlId = 0
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(86, 77)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(81, 47)
        Me.SwLabel1.TabIndex = 98
        Me.SwLabel1.Text = "Subject:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = 0
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(86, 54)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(81, 18)
        Me.SwLabel2.TabIndex = 97
        Me.SwLabel2.Text = "To: "
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel2.ZControlId = 0
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Location = New System.Drawing.Point(86, 29)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(81, 18)
        Me.SwLabel3.TabIndex = 96
        Me.SwLabel3.Text = "From:"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel3.ZControlId = 0
        '
        'SwLabel4
        '
        Me.SwLabel4.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel4.Location = New System.Drawing.Point(86, 5)
        Me.SwLabel4.Name = "SwLabel4"
        Me.SwLabel4.Size = New System.Drawing.Size(81, 18)
        Me.SwLabel4.TabIndex = 95
        Me.SwLabel4.Text = "Time: "
        Me.SwLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel4.ZControlId = 0
        '
        'C1Report1
        '
        Me.C1Report1.ReportDefinition = resources.GetString("C1Report1.ReportDefinition")
        Me.C1Report1.ReportName = "C1Report1"
        '
        'frmOpenDirectEmail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(644, 516)
        Me.Controls.Add(Me.SwLabel1)
        Me.Controls.Add(Me.SwLabel2)
        Me.Controls.Add(Me.SwLabel3)
        Me.Controls.Add(Me.SwLabel4)
        Me.Controls.Add(Me.btnIncorporate)
        Me.Controls.Add(Me.btnOpenAttachment)
        Me.Controls.Add(Me.fgAttachement)
        Me.Controls.Add(Me.lbSubject)
        Me.Controls.Add(Me.lbTo)
        Me.Controls.Add(Me.lbFrom)
        Me.Controls.Add(Me.lbDate)
        Me.Controls.Add(Me.txtMsg)
        Me.Name = "frmOpenDirectEmail"
        Me.Text = "View Direct E-Mail"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.txtMsg, 0)
        Me.Controls.SetChildIndex(Me.lbDate, 0)
        Me.Controls.SetChildIndex(Me.lbFrom, 0)
        Me.Controls.SetChildIndex(Me.lbTo, 0)
        Me.Controls.SetChildIndex(Me.lbSubject, 0)
        Me.Controls.SetChildIndex(Me.fgAttachement, 0)
        Me.Controls.SetChildIndex(Me.btnOpenAttachment, 0)
        Me.Controls.SetChildIndex(Me.btnIncorporate, 0)
        Me.Controls.SetChildIndex(Me.SwLabel4, 0)
        Me.Controls.SetChildIndex(Me.SwLabel3, 0)
        Me.Controls.SetChildIndex(Me.SwLabel2, 0)
        Me.Controls.SetChildIndex(Me.SwLabel1, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgAttachement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1Report1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btPrint As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents btForward As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents btReply As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents txtMsg As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents lbDate As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lbFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lbTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lbSubject As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents fgAttachement As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnOpenAttachment As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents btnIncorporate As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel2 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel3 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel4 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents C1Report1 As C1.C1Report.C1Report
End Class
