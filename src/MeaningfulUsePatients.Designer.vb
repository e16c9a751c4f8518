<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MeaningfulUsePatients
    Inherits melralin.solutions.swfrmStandard.swfrmStandard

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
        Me.components = New System.ComponentModel.Container
        Me.dgvResults = New System.Windows.Forms.DataGridView
        Me.lblMeasure = New System.Windows.Forms.Label
        Me.lblCount = New System.Windows.Forms.Label
        Me.txtMeasure = New Melralin.Solutions.swWindowControls.swTextBox
        Me.txtCount = New Melralin.Solutions.swWindowControls.swTextBox
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Size = New System.Drawing.Size(80, 505)
        '
        'dgvResults
        '
        Me.dgvResults.AllowUserToAddRows = False
        Me.dgvResults.AllowUserToDeleteRows = False
        Me.dgvResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvResults.Location = New System.Drawing.Point(86, 60)
        Me.dgvResults.Name = "dgvResults"
        Me.dgvResults.ReadOnly = True
        Me.dgvResults.Size = New System.Drawing.Size(747, 433)
        Me.dgvResults.TabIndex = 6
        '
        'lblMeasure
        '
        Me.lblMeasure.BackColor = System.Drawing.Color.Transparent
        Me.lblMeasure.Location = New System.Drawing.Point(86, 8)
        Me.lblMeasure.Name = "lblMeasure"
        Me.lblMeasure.Size = New System.Drawing.Size(200, 24)
        Me.lblMeasure.TabIndex = 16
        Me.lblMeasure.Text = "Measure:"
        '
        'lblCount
        '
        Me.lblCount.BackColor = System.Drawing.Color.Transparent
        Me.lblCount.Location = New System.Drawing.Point(86, 33)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(200, 24)
        Me.lblCount.TabIndex = 17
        Me.lblCount.Text = "Count:"
        '
        'txtMeasure
        '
        Me.txtMeasure.Location = New System.Drawing.Point(188, 5)
        Me.txtMeasure.MaxLength = 30
        Me.txtMeasure.Name = "txtMeasure"
        Me.txtMeasure.Size = New System.Drawing.Size(411, 24)
        Me.txtMeasure.TabIndex = 18
        Me.txtMeasure.Z_Val_FieldReference = Nothing
        Me.txtMeasure.Z_Val_MaskEdit = ""
        Me.txtMeasure.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtMeasure.Z_Val_Required = False
        Me.txtMeasure.Z_Val_ShowErrorIcon = False
        Me.txtMeasure.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtMeasure.Z_Val_ValidText = Nothing
        Me.txtMeasure.ZColumnName = "first_name"
        Me.txtMeasure.ZControlId = 1
        Me.txtMeasure.ZDataType = Nothing
        Me.txtMeasure.ZIsKey = False
        Me.txtMeasure.ZNotesMiscKey = False
        Me.txtMeasure.ZScreenPartId = 0
        Me.txtMeasure.ZTableName = Nothing
        '
        'txtCount
        '
        Me.txtCount.Location = New System.Drawing.Point(188, 30)
        Me.txtCount.MaxLength = 30
        Me.txtCount.Name = "txtCount"
        Me.txtCount.Size = New System.Drawing.Size(77, 24)
        Me.txtCount.TabIndex = 19
        Me.txtCount.Z_Val_FieldReference = Nothing
        Me.txtCount.Z_Val_MaskEdit = ""
        Me.txtCount.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.None
        Me.txtCount.Z_Val_Required = False
        Me.txtCount.Z_Val_ShowErrorIcon = False
        Me.txtCount.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.None
        Me.txtCount.Z_Val_ValidText = Nothing
        Me.txtCount.ZColumnName = "first_name"
        Me.txtCount.ZControlId = 1
        Me.txtCount.ZDataType = Nothing
        Me.txtCount.ZIsKey = False
        Me.txtCount.ZNotesMiscKey = False
        Me.txtCount.ZScreenPartId = 0
        Me.txtCount.ZTableName = Nothing
        '
        'MeaningfulUsePatients
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(845, 505)
        Me.Controls.Add(Me.txtCount)
        Me.Controls.Add(Me.txtMeasure)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.lblMeasure)
        Me.Controls.Add(Me.dgvResults)
        Me.Name = "MeaningfulUsePatients"
        Me.Text = "MeaningfulUsePatients"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.dgvResults, 0)
        Me.Controls.SetChildIndex(Me.lblMeasure, 0)
        Me.Controls.SetChildIndex(Me.lblCount, 0)
        Me.Controls.SetChildIndex(Me.txtMeasure, 0)
        Me.Controls.SetChildIndex(Me.txtCount, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvResults As System.Windows.Forms.DataGridView
    Friend WithEvents lblMeasure As System.Windows.Forms.Label
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents txtMeasure As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtCount As Melralin.Solutions.swWindowControls.swTextBox
End Class
