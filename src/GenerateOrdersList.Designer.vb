<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenerateOrdersList
#Region "Windows Form Designer generated code"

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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GenerateOrdersList))
        Me.fgOrders = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.pbPrintOrder = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.SwGroupBox1 = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.SwPanel23 = New Melralin.Solutions.swWindowControls.swPanel
        Me.rbProcedure = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbMRI = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbXRAY = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbLab = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.SwLabel6 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cmbOffice = New Melralin.Solutions.swWindowControls.swComboBox
        Me.cmbStatus = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel5 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cmbProvider = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel13 = New Melralin.Solutions.swWindowControls.swLabel
        Me.rbSortDate = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.rbSortName = New Melralin.Solutions.swWindowControls.swRadioButton
        Me.SwLabel4 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.dtpFromDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.dtpToDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.pbSearch = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SwGroupBox1.SuspendLayout()
        Me.SwPanel23.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbSearch)
        Me.pnlStandard.Controls.Add(Me.pbPrintOrder)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 545)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbPrintOrder, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbSearch, 0)
        '
        'fgOrders
        '
        Me.fgOrders.AllowEditing = False
        Me.fgOrders.ColumnInfo = resources.GetString("fgOrders.ColumnInfo")
        Me.fgOrders.ExtendLastCol = True
        Me.fgOrders.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgOrders.Location = New System.Drawing.Point(86, 134)
        Me.fgOrders.Name = "fgOrders"
        Me.fgOrders.Rows.Count = 1
        Me.fgOrders.Rows.DefaultSize = 25
        Me.fgOrders.Size = New System.Drawing.Size(871, 399)
        Me.fgOrders.StyleInfo = resources.GetString("fgOrders.StyleInfo")
        Me.fgOrders.TabIndex = 26
        '
        'pbPrintOrder
        '
        Me.pbPrintOrder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbPrintOrder.Location = New System.Drawing.Point(8, 214)
        Me.pbPrintOrder.Name = "pbPrintOrder"
        Me.pbPrintOrder.Size = New System.Drawing.Size(64, 64)
        Me.pbPrintOrder.TabIndex = 6
        Me.pbPrintOrder.Text = "Print List"
        Me.pbPrintOrder.ZControlId = 0
        '
        'SwGroupBox1
        '
        Me.SwGroupBox1.Controls.Add(Me.SwPanel23)
        Me.SwGroupBox1.Controls.Add(Me.SwLabel6)
        Me.SwGroupBox1.Controls.Add(Me.cmbOffice)
        Me.SwGroupBox1.Controls.Add(Me.cmbStatus)
        Me.SwGroupBox1.Controls.Add(Me.SwLabel5)
        Me.SwGroupBox1.Controls.Add(Me.cmbProvider)
        Me.SwGroupBox1.Controls.Add(Me.SwLabel13)
        Me.SwGroupBox1.Controls.Add(Me.rbSortDate)
        Me.SwGroupBox1.Controls.Add(Me.rbSortName)
        Me.SwGroupBox1.Controls.Add(Me.SwLabel4)
        Me.SwGroupBox1.Controls.Add(Me.SwLabel3)
        Me.SwGroupBox1.Controls.Add(Me.SwLabel1)
        Me.SwGroupBox1.Controls.Add(Me.dtpFromDate)
        Me.SwGroupBox1.Controls.Add(Me.SwLabel2)
        Me.SwGroupBox1.Controls.Add(Me.dtpToDate)
        Me.SwGroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwGroupBox1.Location = New System.Drawing.Point(86, 8)
        Me.SwGroupBox1.Name = "SwGroupBox1"
        Me.SwGroupBox1.Size = New System.Drawing.Size(871, 120)
        Me.SwGroupBox1.TabIndex = 27
        Me.SwGroupBox1.TabStop = False
        Me.SwGroupBox1.Text = "Search Criteria"
        '
        'SwPanel23
        '
        Me.SwPanel23.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel23.Controls.Add(Me.rbProcedure)
        Me.SwPanel23.Controls.Add(Me.rbMRI)
        Me.SwPanel23.Controls.Add(Me.rbXRAY)
        Me.SwPanel23.Controls.Add(Me.rbLab)
        Me.SwPanel23.Location = New System.Drawing.Point(91, 57)
        Me.SwPanel23.Name = "SwPanel23"
        Me.SwPanel23.Size = New System.Drawing.Size(422, 24)
        Me.SwPanel23.TabIndex = 95
        Me.SwPanel23.ZColumnName = ""
        Me.SwPanel23.ZPanelType = 1
        '
        'rbProcedure
        '
        Me.rbProcedure.BackColor = System.Drawing.Color.Transparent
        Me.rbProcedure.Location = New System.Drawing.Point(299, 0)
        Me.rbProcedure.Name = "rbProcedure"
        Me.rbProcedure.Size = New System.Drawing.Size(99, 24)
        Me.rbProcedure.TabIndex = 95
        Me.rbProcedure.Text = "Procedure"
        Me.rbProcedure.UseVisualStyleBackColor = False
        Me.rbProcedure.ZCheckedColor = 0
        Me.rbProcedure.ZColumnName = ""
        Me.rbProcedure.ZControlId = 0
        Me.rbProcedure.ZDatabaseValue = Nothing
        Me.rbProcedure.ZFamily = 0
        Me.rbProcedure.ZIsKey = False
        Me.rbProcedure.ZSaveValue = ""
        Me.rbProcedure.ZTableName = Nothing
        '
        'rbMRI
        '
        Me.rbMRI.BackColor = System.Drawing.Color.Transparent
        Me.rbMRI.Location = New System.Drawing.Point(112, 0)
        Me.rbMRI.Name = "rbMRI"
        Me.rbMRI.Size = New System.Drawing.Size(68, 24)
        Me.rbMRI.TabIndex = 94
        Me.rbMRI.Text = "MRI"
        Me.rbMRI.UseVisualStyleBackColor = False
        Me.rbMRI.ZCheckedColor = 0
        Me.rbMRI.ZColumnName = ""
        Me.rbMRI.ZControlId = 0
        Me.rbMRI.ZDatabaseValue = Nothing
        Me.rbMRI.ZFamily = 0
        Me.rbMRI.ZIsKey = False
        Me.rbMRI.ZSaveValue = ""
        Me.rbMRI.ZTableName = Nothing
        '
        'rbXRAY
        '
        Me.rbXRAY.BackColor = System.Drawing.Color.Transparent
        Me.rbXRAY.Location = New System.Drawing.Point(10, 0)
        Me.rbXRAY.Name = "rbXRAY"
        Me.rbXRAY.Size = New System.Drawing.Size(75, 24)
        Me.rbXRAY.TabIndex = 0
        Me.rbXRAY.Text = "XRAY"
        Me.rbXRAY.UseVisualStyleBackColor = False
        Me.rbXRAY.ZCheckedColor = 0
        Me.rbXRAY.ZColumnName = ""
        Me.rbXRAY.ZControlId = 0
        Me.rbXRAY.ZDatabaseValue = Nothing
        Me.rbXRAY.ZFamily = 1
        Me.rbXRAY.ZIsKey = False
        Me.rbXRAY.ZSaveValue = ""
        Me.rbXRAY.ZTableName = Nothing
        '
        'rbLab
        '
        Me.rbLab.BackColor = System.Drawing.Color.Transparent
        Me.rbLab.Location = New System.Drawing.Point(207, 0)
        Me.rbLab.Name = "rbLab"
        Me.rbLab.Size = New System.Drawing.Size(65, 24)
        Me.rbLab.TabIndex = 1
        Me.rbLab.Text = "Lab"
        Me.rbLab.UseVisualStyleBackColor = False
        Me.rbLab.ZCheckedColor = 0
        Me.rbLab.ZColumnName = ""
        Me.rbLab.ZControlId = 0
        Me.rbLab.ZDatabaseValue = Nothing
        Me.rbLab.ZFamily = 0
        Me.rbLab.ZIsKey = False
        Me.rbLab.ZSaveValue = ""
        Me.rbLab.ZTableName = Nothing
        '
        'SwLabel6
        '
        Me.SwLabel6.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel6.Location = New System.Drawing.Point(591, 56)
        Me.SwLabel6.Name = "SwLabel6"
        Me.SwLabel6.Size = New System.Drawing.Size(72, 23)
        Me.SwLabel6.TabIndex = 65
        Me.SwLabel6.Text = "Office:"
        Me.SwLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel6.ZControlId = 0
        '
        'cmbOffice
        '
        Me.cmbOffice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOffice.Location = New System.Drawing.Point(665, 55)
        Me.cmbOffice.Name = "cmbOffice"
        Me.cmbOffice.Size = New System.Drawing.Size(200, 26)
        Me.cmbOffice.TabIndex = 64
        Me.cmbOffice.ZColumnName = ""
        Me.cmbOffice.ZComboBoxId = 6
        Me.cmbOffice.ZControlId = 0
        Me.cmbOffice.ZDataType = "Number"
        Me.cmbOffice.ZIsKey = False
        Me.cmbOffice.ZTableName = Nothing
        '
        'cmbStatus
        '
        Me.cmbStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStatus.Location = New System.Drawing.Point(665, 85)
        Me.cmbStatus.Name = "cmbStatus"
        Me.cmbStatus.Size = New System.Drawing.Size(200, 26)
        Me.cmbStatus.TabIndex = 63
        Me.cmbStatus.ZColumnName = ""
        Me.cmbStatus.ZComboBoxId = (-67)
        Me.cmbStatus.ZControlId = 0
        Me.cmbStatus.ZDataType = Nothing
        Me.cmbStatus.ZIsKey = False
        Me.cmbStatus.ZTableName = Nothing
        '
        'SwLabel5
        '
        Me.SwLabel5.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel5.Location = New System.Drawing.Point(591, 85)
        Me.SwLabel5.Name = "SwLabel5"
        Me.SwLabel5.Size = New System.Drawing.Size(72, 23)
        Me.SwLabel5.TabIndex = 62
        Me.SwLabel5.Text = "Status:"
        Me.SwLabel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel5.ZControlId = 0
        '
        'cmbProvider
        '
        Me.cmbProvider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProvider.Location = New System.Drawing.Point(665, 23)
        Me.cmbProvider.Name = "cmbProvider"
        Me.cmbProvider.Size = New System.Drawing.Size(200, 26)
        Me.cmbProvider.TabIndex = 61
        Me.cmbProvider.ZColumnName = ""
        Me.cmbProvider.ZComboBoxId = 5
        Me.cmbProvider.ZControlId = 0
        Me.cmbProvider.ZDataType = "Number"
        Me.cmbProvider.ZIsKey = False
        Me.cmbProvider.ZTableName = Nothing
        '
        'SwLabel13
        '
        Me.SwLabel13.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel13.Location = New System.Drawing.Point(591, 24)
        Me.SwLabel13.Name = "SwLabel13"
        Me.SwLabel13.Size = New System.Drawing.Size(72, 23)
        Me.SwLabel13.TabIndex = 60
        Me.SwLabel13.Text = "Provider:"
        Me.SwLabel13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel13.ZControlId = 0
        '
        'rbSortDate
        '
        Me.rbSortDate.BackColor = System.Drawing.Color.Transparent
        Me.rbSortDate.Location = New System.Drawing.Point(203, 88)
        Me.rbSortDate.Name = "rbSortDate"
        Me.rbSortDate.Size = New System.Drawing.Size(64, 24)
        Me.rbSortDate.TabIndex = 9
        Me.rbSortDate.Text = "Date"
        Me.rbSortDate.UseVisualStyleBackColor = False
        Me.rbSortDate.Visible = False
        Me.rbSortDate.ZCheckedColor = 0
        Me.rbSortDate.ZColumnName = "sex"
        Me.rbSortDate.ZControlId = 0
        Me.rbSortDate.ZDatabaseValue = "Male"
        Me.rbSortDate.ZFamily = 0
        Me.rbSortDate.ZIsKey = False
        Me.rbSortDate.ZSaveValue = ""
        Me.rbSortDate.ZTableName = Nothing
        '
        'rbSortName
        '
        Me.rbSortName.BackColor = System.Drawing.Color.Transparent
        Me.rbSortName.Location = New System.Drawing.Point(101, 88)
        Me.rbSortName.Name = "rbSortName"
        Me.rbSortName.Size = New System.Drawing.Size(88, 24)
        Me.rbSortName.TabIndex = 8
        Me.rbSortName.Text = "Name"
        Me.rbSortName.UseVisualStyleBackColor = False
        Me.rbSortName.Visible = False
        Me.rbSortName.ZCheckedColor = 0
        Me.rbSortName.ZColumnName = "sex"
        Me.rbSortName.ZControlId = 0
        Me.rbSortName.ZDatabaseValue = "Female"
        Me.rbSortName.ZFamily = 1
        Me.rbSortName.ZIsKey = False
        Me.rbSortName.ZSaveValue = ""
        Me.rbSortName.ZTableName = Nothing
        '
        'SwLabel4
        '
        Me.SwLabel4.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel4.Location = New System.Drawing.Point(8, 56)
        Me.SwLabel4.Name = "SwLabel4"
        Me.SwLabel4.Size = New System.Drawing.Size(88, 23)
        Me.SwLabel4.TabIndex = 4
        Me.SwLabel4.Text = "Type:"
        Me.SwLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel4.ZControlId = 0
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Location = New System.Drawing.Point(8, 88)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(88, 23)
        Me.SwLabel3.TabIndex = 7
        Me.SwLabel3.Text = "Sort By:"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel3.Visible = False
        Me.SwLabel3.ZControlId = 0
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(8, 24)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(88, 23)
        Me.SwLabel1.TabIndex = 0
        Me.SwLabel1.Text = "From Date:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = 0
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Checked = False
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(101, 24)
        Me.dtpFromDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(152, 24)
        Me.dtpFromDate.TabIndex = 1
        Me.dtpFromDate.ZColumnName = Nothing
        Me.dtpFromDate.ZControlId = 0
        Me.dtpFromDate.ZIsKey = False
        Me.dtpFromDate.ZTableName = Nothing
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(277, 24)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(78, 23)
        Me.SwLabel2.TabIndex = 2
        Me.SwLabel2.Text = "To Date:"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel2.ZControlId = 0
        '
        'dtpToDate
        '
        Me.dtpToDate.Checked = False
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDate.Location = New System.Drawing.Point(361, 24)
        Me.dtpToDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(152, 24)
        Me.dtpToDate.TabIndex = 3
        Me.dtpToDate.ZColumnName = Nothing
        Me.dtpToDate.ZControlId = 0
        Me.dtpToDate.ZIsKey = False
        Me.dtpToDate.ZTableName = Nothing
        '
        'pbSearch
        '
        Me.pbSearch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbSearch.Location = New System.Drawing.Point(8, 134)
        Me.pbSearch.Name = "pbSearch"
        Me.pbSearch.Size = New System.Drawing.Size(64, 64)
        Me.pbSearch.TabIndex = 7
        Me.pbSearch.Text = "Search"
        Me.pbSearch.ZControlId = 0
        '
        'GenerateOrdersList
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.CancelButton = Nothing
        Me.ClientSize = New System.Drawing.Size(969, 545)
        Me.Controls.Add(Me.SwGroupBox1)
        Me.Controls.Add(Me.fgOrders)
        Me.Name = "GenerateOrdersList"
        Me.Text = "Generate Orders Lists"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.fgOrders, 0)
        Me.Controls.SetChildIndex(Me.SwGroupBox1, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SwGroupBox1.ResumeLayout(False)
        Me.SwPanel23.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

    Friend WithEvents fgOrders As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SwGroupBox1 As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents cmbProvider As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel13 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents rbSortDate As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbSortName As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents SwLabel4 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel3 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents dtpFromDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents SwLabel2 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents dtpToDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents pbSearch As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cmbStatus As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel5 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel6 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents cmbOffice As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwPanel23 As Melralin.Solutions.swWindowControls.swPanel
    Friend WithEvents rbMRI As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbXRAY As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbLab As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbProcedure As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents pbPrintOrder As Melralin.Solutions.swWindowControls.swButtonGeneric
End Class
