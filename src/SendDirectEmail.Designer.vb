<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SendDirectEmail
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SendDirectEmail))
        Me.lbSubject = New Melralin.Solutions.swWindowControls.swLabel
        Me.lbTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtSubject = New Melralin.Solutions.swWindowControls.swTextBox
        Me.fgAttachment = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.txtMsg = New Melralin.Solutions.swWindowControls.swTextBox
        Me.btSend = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btnAttach = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btnRemove = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.cmbContacts = New System.Windows.Forms.ComboBox
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgAttachment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.btSend)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 474)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btSend, 0)
        '
        'lbSubject
        '
        Me.lbSubject.BackColor = System.Drawing.Color.Transparent
        Me.lbSubject.Location = New System.Drawing.Point(86, 38)
        Me.lbSubject.Name = "lbSubject"
        Me.lbSubject.Size = New System.Drawing.Size(80, 24)
        Me.lbSubject.TabIndex = 95
        Me.lbSubject.Text = "Subject:"
        Me.lbSubject.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSubject.ZControlId = 0
        '
        'lbTo
        '
        Me.lbTo.BackColor = System.Drawing.Color.Transparent
        Me.lbTo.Location = New System.Drawing.Point(86, 9)
        Me.lbTo.Name = "lbTo"
        Me.lbTo.Size = New System.Drawing.Size(80, 24)
        Me.lbTo.TabIndex = 94
        Me.lbTo.Text = "To: "
        Me.lbTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTo.ZControlId = 0
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(154, 38)
        Me.txtSubject.MaxLength = 40
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(485, 24)
        Me.txtSubject.TabIndex = 96
        Me.txtSubject.Z_Val_FieldReference = Nothing
        Me.txtSubject.Z_Val_MaskEdit = ""
        Me.txtSubject.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtSubject.Z_Val_Required = False
        Me.txtSubject.Z_Val_ShowErrorIcon = False
        Me.txtSubject.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtSubject.Z_Val_ValidText = Nothing
        Me.txtSubject.ZColumnName = "name"
        Me.txtSubject.ZControlId = 0
        Me.txtSubject.ZDataType = Nothing
        Me.txtSubject.ZIsKey = False
        Me.txtSubject.ZNotesMiscKey = False
        Me.txtSubject.ZScreenPartId = 0
        Me.txtSubject.ZTableName = Nothing
        '
        'fgAttachment
        '
        Me.fgAttachment.AllowEditing = False
        Me.fgAttachment.ColumnInfo = resources.GetString("fgAttachment.ColumnInfo")
        Me.fgAttachment.Location = New System.Drawing.Point(89, 364)
        Me.fgAttachment.Name = "fgAttachment"
        Me.fgAttachment.Rows.Count = 1
        Me.fgAttachment.Rows.DefaultSize = 23
        Me.fgAttachment.Size = New System.Drawing.Size(550, 103)
        Me.fgAttachment.StyleInfo = resources.GetString("fgAttachment.StyleInfo")
        Me.fgAttachment.TabIndex = 244
        '
        'txtMsg
        '
        Me.txtMsg.Location = New System.Drawing.Point(89, 68)
        Me.txtMsg.MaxLength = 300
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMsg.Size = New System.Drawing.Size(550, 263)
        Me.txtMsg.TabIndex = 243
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
        'btSend
        '
        Me.btSend.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btSend.Location = New System.Drawing.Point(8, 86)
        Me.btSend.Name = "btSend"
        Me.btSend.Size = New System.Drawing.Size(64, 64)
        Me.btSend.TabIndex = 14
        Me.btSend.Text = "Send"
        Me.btSend.ZControlId = 0
        '
        'btnAttach
        '
        Me.btnAttach.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAttach.Image = My.Resources.Resources.folder1
        Me.btnAttach.Location = New System.Drawing.Point(87, 337)
        Me.btnAttach.Name = "btnAttach"
        Me.btnAttach.Size = New System.Drawing.Size(98, 24)
        Me.btnAttach.TabIndex = 251
        Me.btnAttach.Text = "Attach"
        Me.btnAttach.ZControlId = 0
        '
        'btnRemove
        '
        Me.btnRemove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRemove.Image = My.Resources.Resources.requiredBang
        Me.btnRemove.Location = New System.Drawing.Point(229, 337)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(98, 24)
        Me.btnRemove.TabIndex = 252
        Me.btnRemove.Text = "Remove"
        Me.btnRemove.ZControlId = 0
        '
        'cmbContacts
        '
        Me.cmbContacts.FormattingEnabled = True
        Me.cmbContacts.Location = New System.Drawing.Point(154, 8)
        Me.cmbContacts.Name = "cmbContacts"
        Me.cmbContacts.Size = New System.Drawing.Size(485, 26)
        Me.cmbContacts.TabIndex = 253
        '
        'SendDirectEmail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(652, 474)
        Me.Controls.Add(Me.cmbContacts)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAttach)
        Me.Controls.Add(Me.fgAttachment)
        Me.Controls.Add(Me.txtMsg)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.lbSubject)
        Me.Controls.Add(Me.lbTo)
        Me.Name = "SendDirectEmail"
        Me.Text = "Send Direct Email"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.lbTo, 0)
        Me.Controls.SetChildIndex(Me.lbSubject, 0)
        Me.Controls.SetChildIndex(Me.txtSubject, 0)
        Me.Controls.SetChildIndex(Me.txtMsg, 0)
        Me.Controls.SetChildIndex(Me.fgAttachment, 0)
        Me.Controls.SetChildIndex(Me.btnAttach, 0)
        Me.Controls.SetChildIndex(Me.btnRemove, 0)
        Me.Controls.SetChildIndex(Me.cmbContacts, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgAttachment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbSubject As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lbTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtSubject As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents fgAttachment As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents txtMsg As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents btSend As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents btnAttach As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents btnRemove As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cmbContacts As System.Windows.Forms.ComboBox
End Class
