' Declares part of a standard form holding two date pickers, provider, office and stage combo
' boxes, two buttons, a flex grid, a template path, four flags and two lists. The constructor runs
' InitializeComponent before it touches any control, then sets both date pickers and loads the
' provider and stage combo boxes. Dispose frees the designer container before it hands off to the
' base form.
Imports Melralin.SOAP.Patient
Imports Melralin.SOAP
Imports Melralin.Solutions.swWindowControls
Imports System.Windows.Forms.ColumnHeader
Imports Melralin.Solutions.globals


Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports CDBNETCL.APLWrite
Imports CDBNETCL.Properties
Imports Newtonsoft.Json

Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The pickers exist only after InitializeComponent, so their flags and short date format
        ' must be set after that call.
        dtpFromDate.bInitializing = False
        dtpFromDate.bStayFalse = False
        dtpFromDate.Format = DateTimePickerFormat.Short
        dtpFromDate.bSkipValueChangedFormating = True
        dtpToDate.bInitializing = False
        dtpToDate.bStayFalse = False
        dtpToDate.Format = DateTimePickerFormat.Short
        dtpToDate.bSkipValueChangedFormating = True
        'Setting ComboBoxes 
        cmbProvider.LoadComboBox()
        cmbStage.LoadComboBox()
        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The components container is checked for Nothing before it is disposed, and base disposal
    ''' runs in every case.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents SwGroupBox3 As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents dtpFromDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents dtpToDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents pbGetMetrics As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents pbExportMetrics As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cmbProvider As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel13 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents cmbOffice As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel14 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents fgMeaningfulUse As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cmbStage As swComboBox
    Friend WithEvents SwLabel21 As swLabel
    ''' <summary>
    ''' The path is joined by plain concatenation, so it is right only when gApplicationExeDirectory
    ''' already ends with a directory separator.
    ''' </summary>
    Private PQRItemplateFile As String = gApplicationExeDirectory & "templates\PQRI_1.0.txt"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

    Private hv_stats As String = 0
    ''' <summary>
    ''' All four flags start as False, the Boolean default.
    ''' </summary>
    Private NotDoingBloodPressure As Boolean
    Private NotDoingHeightWeight As Boolean
    Private VitalsFromAge2 As Boolean
    Private CPOEMedsStage1OriginalCalc As Boolean
    ''' <summary>
    ''' Both lists are created empty with the form, and as untyped ArrayLists their items need a
    ''' cast when read back.
    ''' </summary>
    Dim Numerator As New ArrayList
    Dim Denominator As New ArrayList

End Class
