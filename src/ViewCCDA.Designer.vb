<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ViewCCDA
    '''<summary>
    '''Required designer variable.
    '''</summary>
    Private components As System.ComponentModel.IContainer

    '''<summary>
    '''Clean up any resources being used.
    '''</summary>
    '''<param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ViewCCDA))
        Me.rbViewAll = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbViewSections = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.btnView = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.fgSelections = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgSelections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.btnView)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 366)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnView, 0)
        '
        'rbViewAll
        '
        Me.rbViewAll.BackColor = System.Drawing.Color.Transparent
        Me.rbViewAll.Location = New System.Drawing.Point(91, 29)
        Me.rbViewAll.Name = "rbViewAll"
        Me.rbViewAll.Size = New System.Drawing.Size(152, 24)
        Me.rbViewAll.TabIndex = 82
        Me.rbViewAll.Text = "View All"
        Me.rbViewAll.UseVisualStyleBackColor = False
        Me.rbViewAll.ZCheckedColor = 0
        Me.rbViewAll.ZColumnName = Nothing
        Me.rbViewAll.ZControlId = 0
        Me.rbViewAll.ZDatabaseValue = Nothing
        Me.rbViewAll.ZFamily = 0
        Me.rbViewAll.ZIsKey = False
        Me.rbViewAll.ZSaveValue = Nothing
        Me.rbViewAll.ZTableName = Nothing
        '
        'rbViewSections
        '
        Me.rbViewSections.BackColor = System.Drawing.Color.Transparent
        Me.rbViewSections.Location = New System.Drawing.Point(91, 59)
        Me.rbViewSections.Name = "rbViewSections"
        Me.rbViewSections.Size = New System.Drawing.Size(152, 24)
        Me.rbViewSections.TabIndex = 83
        Me.rbViewSections.Text = "View Sections"
        Me.rbViewSections.UseVisualStyleBackColor = False
        Me.rbViewSections.ZCheckedColor = 0
        Me.rbViewSections.ZColumnName = Nothing
        Me.rbViewSections.ZControlId = 0
        Me.rbViewSections.ZDatabaseValue = Nothing
        Me.rbViewSections.ZFamily = 0
        Me.rbViewSections.ZIsKey = False
        Me.rbViewSections.ZSaveValue = Nothing
        Me.rbViewSections.ZTableName = Nothing
        '
        'btnView
        '
        Me.btnView.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnView.Location = New System.Drawing.Point(8, 86)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(64, 64)
        Me.btnView.TabIndex = 8
        Me.btnView.Text = "View"
        Me.btnView.ZControlId = 0
        '
        'fgSelections
        '
        Me.fgSelections.ColumnInfo = resources.GetString("fgSelections.ColumnInfo")
        Me.fgSelections.Enabled = False
        Me.fgSelections.ExtendLastCol = True
        Me.fgSelections.Location = New System.Drawing.Point(86, 100)
        Me.fgSelections.Name = "fgSelections"
        Me.fgSelections.Rows.DefaultSize = 23
        Me.fgSelections.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgSelections.Size = New System.Drawing.Size(425, 266)
        Me.fgSelections.StyleInfo = resources.GetString("fgSelections.StyleInfo")
        Me.fgSelections.TabIndex = 84
        '
        'ViewCCDA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(512, 366)
        Me.Controls.Add(Me.fgSelections)
        Me.Controls.Add(Me.rbViewSections)
        Me.Controls.Add(Me.rbViewAll)
        Me.Name = "ViewCCDA"
        Me.Text = "View CCDA"
        Me.ZScreenId = 224
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.rbViewAll, 0)
        Me.Controls.SetChildIndex(Me.rbViewSections, 0)
        Me.Controls.SetChildIndex(Me.fgSelections, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgSelections, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbViewAll As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbViewSections As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents btnView As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents fgSelections As C1.Win.C1FlexGrid.C1FlexGrid
End Class
