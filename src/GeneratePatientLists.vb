' Code-behind for a Windows form that derives from swfrmStandard and gathers patient search
' criteria. The constructor first lets InitializeComponent build every control declared at the
' bottom of the class. It then fills the medication, test, race, ethnicity, language and
' age-search combo boxes and selects rbAnd. ResetFields runs last, once all lists are loaded.
' Dispose releases the designer components before handing off to the base form.
Imports melralin.solutions.swglobals
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class GeneratePatientLists
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Both lists are created with the form, so each new instance starts with its own empty
    ''' collections.
    ''' </summary>
    Dim CategoryId As ArrayList = New ArrayList
    Dim PlanAudit As ArrayList = New ArrayList
    ''' <summary>
    ''' Pipe-delimited text holding 1 through 10, each followed by "|"; splitting on "|" gives ten
    ''' numbers plus a trailing empty entry.
    ''' </summary>
    Dim DiagCount As String = "1|2|3|4|5|6|7|8|9|10|"

    ''' <summary>
    ''' All three flags start False for every new form instance.
    ''' </summary>
    Dim bMedColumn As Boolean = False
    Dim bLabColumn As Boolean = False
    Dim bDiagnosisColumn As Boolean = False

    Public Sub New()

        ' Must come first, because the combo boxes and radio buttons used below only exist after
        ' InitializeComponent creates them.
        Me.InitializeComponent()

        'load the combo box lists
        Me.cmbMedications.LoadComboBox()
        Me.cmbTestName.LoadComboBox()

        Me.cmbRace.LoadComboBox()
        Me.cmbEthnicity.LoadComboBox()
        Me.cmbLanguage.LoadComboBox()

        Me.cmbAgeSearchType.LoadComboBox()

        ' The And option is set before ResetFields runs, so it is already selected at that point.
        Me.rbAnd.Checked = True

        ' Runs only after every combo box list has been loaded, so any values it sets apply to
        ' populated controls.
        Me.ResetFields()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose (disposing True), and the Nothing
        ' check covers a form whose designer created no container.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed on both paths, whatever the value of disposing.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvPatientList As Melralin.Solutions.swWindowControls.swListView
    Friend WithEvents SwLabel14 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel2 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel3 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel4 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents rbFemale As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbMale As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbAll As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents cmbEthnicity As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents cmbRace As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel5 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel7 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel8 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lvLabResultSearch As Melralin.Solutions.swWindowControls.swListView
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader14 As System.Windows.Forms.ColumnHeader
    Friend WithEvents SwLabel6 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents fgQueryCodes As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents fgAvailableCodes As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents lblSelectedCodes As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents btnAdd As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents gbCriteria As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents cmbCategories As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents txtIcdCode As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents SwLabel9 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents txtContains As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents SwLabel10 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel11 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel12 As Melralin.Solutions.swWindowControls.swLabel
End Class
