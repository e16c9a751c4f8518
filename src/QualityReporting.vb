' A Windows form for quality reporting that lets the user pick a date range, provider and office,
' then get, export or print metrics. The constructor builds the designer controls, sets up both
' date pickers the same way and fills the two combo boxes. Dispose releases the designer component
' container before handing off to the base form.
Imports Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.Globals
Imports C1.C1Excel
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web.Script.Serialization
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports Melralin.Solutions.PatientWebService
Imports System.Net.Mail
Imports Melralin.Solutions.SchedulerShared
Imports System.ComponentModel
Imports C1.C1Report

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
    ''' <summary>
    ''' Untyped list, so each element comes back as Object and must be cast by whatever reads it.
    ''' </summary>
    Private QualityMeasures As New ArrayList()
    ''' <summary>
    ''' Built with plain string concatenation and no separator added, so the executable directory
    ''' value must already end in a path separator for this path to resolve.
    ''' </summary>
    Private PQRItemplateFile As String = Melralin.Solutions.Globals.swglobals.gApplicationExeDirectory + "templates\PQRI_1.0.txt"
    Private SavePath As String
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The same four settings are applied to both pickers so the From and To dates behave
        ' alike, and the Short format shows the date without a time.
        dtpFromDate.bInitializing = False
        dtpFromDate.bStayFalse = False
        dtpFromDate.Format = DateTimePickerFormat.Short
        dtpFromDate.bSkipValueChangedFormating = True

        dtpToDate.bInitializing = False
        dtpToDate.bStayFalse = False
        dtpToDate.Format = DateTimePickerFormat.Short
        dtpToDate.bSkipValueChangedFormating = True

        ' The combo boxes are loaded only after InitializeComponent, because that call creates
        ' them and they are Nothing before it.
        cmbProvider.LoadComboBox()
        cmbOffice.LoadComboBox()
        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose, not from the finalizer path, while
        ' the base form is disposed in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SwGroupBox3 As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents dtpFromDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents dtpToDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents pbGetMetrics As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents fgQualityMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pbExportMetrics As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cmbProvider As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel13 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents cmbOffice As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel14 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents pbPrintMetrics As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cbSingleFile As Melralin.Solutions.swWindowControls.swCheckBox
#End Region

End Class
