Partial Class SurveillanceReportGen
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

    Friend WithEvents rtResult As System.Windows.Forms.RichTextBox
    Friend WithEvents lblReportReults As System.Windows.Forms.Label
    Friend WithEvents fgResults As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pbExport As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents lblReportDescription As System.Windows.Forms.Label
    Friend WithEvents txtReportDescrption As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SurveillanceReportGen))
        Me.pbExport = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.fgResults = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.lblReportReults = New System.Windows.Forms.Label
        Me.lblReportDescription = New System.Windows.Forms.Label
        Me.txtReportDescrption = New System.Windows.Forms.TextBox
        Me.rtResult = New System.Windows.Forms.RichTextBox
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbExport)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 488)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbExport, 0)
        '
        'pbExport
        '
        Me.pbExport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbExport.Location = New System.Drawing.Point(8, 103)
        Me.pbExport.Name = "pbExport"
        Me.pbExport.Size = New System.Drawing.Size(64, 64)
        Me.pbExport.TabIndex = 3
        Me.pbExport.Text = "Export"
        Me.pbExport.ZControlId = 0
        '
        'fgResults
        '
        Me.fgResults.AllowEditing = False
        Me.fgResults.ColumnInfo = resources.GetString("fgResults.ColumnInfo")
        Me.fgResults.ExtendLastCol = True
        Me.fgResults.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgResults.Location = New System.Drawing.Point(80, 88)
        Me.fgResults.Name = "fgResults"
        Me.fgResults.Rows.Count = 1
        Me.fgResults.Rows.DefaultSize = 25
        Me.fgResults.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgResults.Size = New System.Drawing.Size(568, 392)
        Me.fgResults.StyleInfo = resources.GetString("fgResults.StyleInfo")
        Me.fgResults.TabIndex = 8
        '
        'lblReportReults
        '
        Me.lblReportReults.BackColor = System.Drawing.Color.Transparent
        Me.lblReportReults.Location = New System.Drawing.Point(80, 56)
        Me.lblReportReults.Name = "lblReportReults"
        Me.lblReportReults.Size = New System.Drawing.Size(120, 23)
        Me.lblReportReults.TabIndex = 9
        Me.lblReportReults.Text = "Search Results:"
        '
        'lblReportDescription
        '
        Me.lblReportDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblReportDescription.Location = New System.Drawing.Point(80, 16)
        Me.lblReportDescription.Name = "lblReportDescription"
        Me.lblReportDescription.Size = New System.Drawing.Size(144, 23)
        Me.lblReportDescription.TabIndex = 10
        Me.lblReportDescription.Text = "Report Description:"
        '
        'txtReportDescrption
        '
        Me.txtReportDescrption.Location = New System.Drawing.Point(224, 16)
        Me.txtReportDescrption.Name = "txtReportDescrption"
        Me.txtReportDescrption.Size = New System.Drawing.Size(424, 24)
        Me.txtReportDescrption.TabIndex = 11
        '
        'rtResult
        '
        Me.rtResult.Location = New System.Drawing.Point(654, 88)
        Me.rtResult.Name = "rtResult"
        Me.rtResult.ReadOnly = True
        Me.rtResult.Size = New System.Drawing.Size(241, 392)
        Me.rtResult.TabIndex = 31
        Me.rtResult.Text = "Message Text:"
        Me.rtResult.Visible = False
        Me.rtResult.WordWrap = False
        '
        'SurveillanceReportGen
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.CancelButton = Nothing
        Me.ClientSize = New System.Drawing.Size(653, 488)
        Me.Controls.Add(Me.rtResult)
        Me.Controls.Add(Me.txtReportDescrption)
        Me.Controls.Add(Me.lblReportDescription)
        Me.Controls.Add(Me.lblReportReults)
        Me.Controls.Add(Me.fgResults)
        Me.Name = "SurveillanceReportGen"
        Me.Text = "Health Surveillance Report Results"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.fgResults, 0)
        Me.Controls.SetChildIndex(Me.lblReportReults, 0)
        Me.Controls.SetChildIndex(Me.lblReportDescription, 0)
        Me.Controls.SetChildIndex(Me.txtReportDescrption, 0)
        Me.Controls.SetChildIndex(Me.rtResult, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
