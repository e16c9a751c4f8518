Partial Class HashValidator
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

    Friend WithEvents lblFile As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents pbValidate As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents SwLabel2 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtHash As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents btnBrowseHash As Melralin.Solutions.swWindowControls.swFileOpen
    Friend WithEvents txtFile As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents btnBrowseFile As Melralin.Solutions.swWindowControls.swFileOpen
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(HashValidator))
        Me.txtHash = New Melralin.Solutions.swWindowControls.swTextBox
        Me.btnBrowseHash = New Melralin.Solutions.swWindowControls.swFileOpen
        Me.lblFile = New Melralin.Solutions.swWindowControls.swLabel
        Me.txtFile = New Melralin.Solutions.swWindowControls.swTextBox
        Me.btnBrowseFile = New Melralin.Solutions.swWindowControls.swFileOpen
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.pbValidate = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'swButtonClose
        '
        Me.swButtonClose.Name = "swButtonClose"
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbValidate)
        Me.pnlStandard.Name = "pnlStandard"
        Me.pnlStandard.Size = New System.Drawing.Size(80, 164)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbValidate, 0)
        '
        'txtHash
        '
        Me.txtHash.Enabled = False
        Me.txtHash.Location = New System.Drawing.Point(184, 56)
        Me.txtHash.MaxLength = 30
        Me.txtHash.Name = "txtHash"
        Me.txtHash.Size = New System.Drawing.Size(544, 24)
        Me.txtHash.TabIndex = 36
        Me.txtHash.Text = ""
        Me.txtHash.Z_Val_FieldReference = Nothing
        Me.txtHash.Z_Val_MaskEdit = ""
        Me.txtHash.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtHash.Z_Val_Required = False
        Me.txtHash.Z_Val_ShowErrorIcon = False
        Me.txtHash.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtHash.Z_Val_ValidText = Nothing
        Me.txtHash.ZColumnName = ""
        Me.txtHash.ZControlId = 1
        Me.txtHash.ZDataType = Nothing
        Me.txtHash.ZIsKey = False
        Me.txtHash.ZNotesMiscKey = False
        Me.txtHash.ZScreenPartId = 0
        Me.txtHash.ZTableName = Nothing
        '
        'btnBrowseHash
        '
        Me.btnBrowseHash.Image = CType(resources.GetObject("btnBrowseHash.Image"), System.Drawing.Image)
        Me.btnBrowseHash.Location = New System.Drawing.Point(728, 56)
        Me.btnBrowseHash.MyFieldToUpdate = Me.txtHash
        Me.btnBrowseHash.Name = "btnBrowseHash"
        Me.btnBrowseHash.Size = New System.Drawing.Size(32, 25)
        Me.btnBrowseHash.TabIndex = 38
        Me.btnBrowseHash.ZFolderOnly = False
        '
        'lblFile
        '
        Me.lblFile.BackColor = System.Drawing.Color.Transparent
        Me.lblFile.Location = New System.Drawing.Point(88, 56)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(80, 24)
        Me.lblFile.TabIndex = 37
        Me.lblFile.Text = "Hash File:"
        Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFile
        '
        Me.txtFile.Enabled = False
        Me.txtFile.Location = New System.Drawing.Point(184, 104)
        Me.txtFile.MaxLength = 30
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(544, 24)
        Me.txtFile.TabIndex = 39
        Me.txtFile.Text = ""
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
        'btnBrowseFile
        '
        Me.btnBrowseFile.Image = CType(resources.GetObject("btnBrowseFile.Image"), System.Drawing.Image)
        Me.btnBrowseFile.Location = New System.Drawing.Point(728, 104)
        Me.btnBrowseFile.MyFieldToUpdate = Me.txtFile
        Me.btnBrowseFile.Name = "btnBrowseFile"
        Me.btnBrowseFile.Size = New System.Drawing.Size(32, 25)
        Me.btnBrowseFile.TabIndex = 41
        Me.btnBrowseFile.ZFolderOnly = False
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(88, 104)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(96, 24)
        Me.SwLabel1.TabIndex = 40
        Me.SwLabel1.Text = "Original File:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbValidate
        '
        Me.pbValidate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbValidate.Location = New System.Drawing.Point(8, 96)
        Me.pbValidate.Name = "pbValidate"
        Me.pbValidate.TabIndex = 42
        Me.pbValidate.Text = "Validate"
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(88, 16)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(360, 24)
        Me.SwLabel2.TabIndex = 42
        Me.SwLabel2.Text = "Please choos the following files to be validated."
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HashValidator
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(770, 164)
        Me.Controls.Add(Me.SwLabel2)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.btnBrowseFile)
        Me.Controls.Add(Me.SwLabel1)
        Me.Controls.Add(Me.txtHash)
        Me.Controls.Add(Me.btnBrowseHash)
        Me.Controls.Add(Me.lblFile)
        Me.Name = "HashValidator"
        Me.Text = "File Validator"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.lblFile, 0)
        Me.Controls.SetChildIndex(Me.btnBrowseHash, 0)
        Me.Controls.SetChildIndex(Me.txtHash, 0)
        Me.Controls.SetChildIndex(Me.SwLabel1, 0)
        Me.Controls.SetChildIndex(Me.btnBrowseFile, 0)
        Me.Controls.SetChildIndex(Me.txtFile, 0)
        Me.Controls.SetChildIndex(Me.SwLabel2, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
