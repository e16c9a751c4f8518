Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports CrystalDecisions.Windows.Forms
Imports Xunit
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>What each printout hands the report viewer: ShowReportViewer's four modes and the phone list.</summary>
Public Class ReportTests

    ''' <summary>
    ''' Each report window is expected to hold exactly one viewer.
    ''' </summary>
    Private Shared Function Viewer(ByVal window As Form) As CrystalReportViewer
        Return window.Controls.OfType(Of CrystalReportViewer)().Single()
    End Function

    ''' <summary>The viewer's heading: the report's name, then "name: value" per parameter, joined by "|".</summary>
    Private Shared Function Heading(ByVal window As Form) As String
        ' The heading is the single Label inside the viewer's first child control. Replacing its
        ' line breaks with "|" turns it into one comparable string.
        Return Viewer(window).Controls(0).Controls.OfType(Of Label)().Single().Text.Replace(vbCrLf, "|")
    End Function

    ''' <summary>The rows of a table the viewer shows, each as its column values joined by "|".</summary>
    Private Shared Function Shown(ByVal window As Form, ByVal table As String) As String()
        ' Each table is a GroupBox captioned with its name, whose first control is a DataGridView
        ' bound to a DataTable. Convert.ToString turns DBNull into "", which is why missing
        ' contact fields show as empty segments.
        Dim box = Viewer(window).Controls(0).Controls.OfType(Of GroupBox)().Single(Function(b) b.Text = table)
        Return CType(CType(box.Controls(0), DataGridView).DataSource, DataTable).Rows.Cast(Of DataRow)().
            Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v)))).ToArray()
    End Function

    Private Shared Function Tables(ByVal window As Form) As String()
        ' Captions come back in control order, so the assertions check the order of the tables as
        ' well as their names.
        Return Viewer(window).Controls(0).Controls.OfType(Of GroupBox)().Select(Function(b) b.Text).ToArray()
    End Function

    <Fact>
    Public Sub MeaningfulUsePrintStatsHandsTheGridRowsTheSelectionAndTheLogo()
        Connect()
        ' Provider 1701 is what the combo lists as "Reed, Rita" below.
        Sql("insert into providers (provider_id, first_name, last_name) values (1701, 'Rita', 'Reed')")
        Using screen As New MeaningfulUseStatistics()
            screen.Show()
            Find(Of ComboBox)(screen, "cmbStage").Text = "Stage 1"
            Find(Of ComboBox)(screen, "cmbProvider").Text = "Reed, Rita"
            Dim grid = Find(Of C1FlexGrid)(screen, "fgMeaningfulUse")
            ' This writes eligible 40, met 30 and rate 75 straight into grid row 1, the first row
            ' under the header.
            grid(1, 1) = 40 : grid(1, 2) = 30 : grid(1, 3) = 75D
            Find(Of Button)(screen, "pbExportMetrics").PerformClick()
            ' Last picks the viewer window opened most recently, which is the one this click
            ' opened.
            Using report = Application.OpenForms.OfType(Of ShowReportViewer)().Last()
                Assert.Equal("MeaningfulUseReport|@FromDate: " & Find(Of DateTimePicker)(screen, "dtpFromDate").Text &
                             "|@ToDate: " & Find(Of DateTimePicker)(screen, "dtpToDate").Text & "|@Provider: Reed, Rita", Heading(report))
                ' One row per grid row under the header, each grid column in its own table.
                Assert.Equal(grid.Rows.Count - 1, Shown(report, "description").Length)
                ' The first row of each column table holds that column's value for grid row 1. The
                ' table names appear exactly as the viewer spells them.
                Assert.Equal({"Problem List", "40", "30", "75", "> 80%"},
                             {"description", "Eligible", "PerformanceMet", "PerformanceRate", "Thershold"}.Select(Function(t) Shown(report, t)(0)))
                Assert.Single(Shown(report, "ChiroLogo"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub QualityMeasuresModeHandsEligibleMetAndExcludedWithTheOffice()
        ' The grid is built in code with 8 columns and one fixed header row, so the row added next
        ' is row 1.
        Dim grid As New C1FlexGrid With {.ColumnInfo = "8,FixedRows:1,Columns:"}
        Dim row As Row = grid.Rows.Add()
        row(0) = "Controlling High Blood Pressure" : row(1) = 4 : row(2) = 3 : row(3) = 1 : row(4) = 75
        ' The arguments are the grid, no list view, the from and to dates, the provider, the
        ' office and mode 2.
        Using report As New ShowReportViewer(grid, Nothing, "1/1/2024", "12/31/2024", "Reed, Rita", "Lakeside", 2)
            report.Show()
            Assert.Equal("QualityMeasuresReport|@OfficeName: Lakeside|@FromDate: 1/1/2024|@ToDate: 12/31/2024|@Provider: Reed, Rita", Heading(report))
            ' Mode 2 gives only these four tables, with no rate, threshold or logo.
            Assert.Equal({"description", "Eligible", "PerformanceMet", "Excluded"}, Tables(report))
            Assert.Equal({"1"}, Shown(report, "Excluded"))
        End Using
    End Sub

    <Fact>
    Public Sub PatientListModeSkipsSubitemsFiveAndSixAndLeavesThePeriodEmptyWithoutDates()
        Dim list As New ListView
        ' The item has nine subitems, in order: id, names, birth date, sex, race, ethnicity,
        ' address and phone.
        list.Items.Add(New ListViewItem({"7", "Hale", "Tom", "1980-05-06", "Male", "White", "Not Hispanic", "1 Elm St, Metairie, LA 70001", "555-0107"}))
        Using report As New ShowReportViewer(Nothing, list, Nothing, Nothing, Nothing, Nothing, 3)
            report.Show()
            ' With no dates given, reportingDate is left empty after its colon.
            Assert.Equal("GeneratePatientReport|@reportingDate: ", Heading(report))
            ' Subitems 5 and 6 do not appear, and the other seven keep their order.
            Assert.Equal({"7|Hale|Tom|1980-05-06|Male|1 Elm St, Metairie, LA 70001|555-0107"}, Shown(report, "PatientTable"))
        End Using
    End Sub

    <Fact>
    Public Sub RemindersPrintTakesNamesFromTheGridAndContactDetailsFromThePatient()
        Connect()
        ' identity_insert allows fixed patient ids so the rows can be picked out of a shared
        ' database. The second patient has no city, state, zip or phone.
        Sql("set identity_insert patient on; insert into patient (patient_id, last_name, first_name, contact_pref, address_1, city, state, zip, phone_1) values " &
             "(1701, 'Ames', 'Iris', 'Phone', '12 Main St', 'Springfield', 'IL', '62701', '555-0171'), " &
             "(1702, 'Bray', 'Otto', 'Email', '9 Oak Ave', null, null, null, null); set identity_insert patient off")
        Sql("insert into clinical_decisions (decision_id, name, rule_type, status, freq_count, freq_period) values (1701, 'Report test recall', 'Reminder', 'Active', 1, 'Year')")
        Using screen As New Reminders()
            screen.Show()
            RemindersTests.Choose(screen.cmbStage, "")
            Find(Of Button)(screen, "pbPrint").PerformClick()
            Using report = Application.OpenForms.OfType(Of ShowReportViewer)().Last()
                Assert.Equal("RemindersReport|@reportingDate: ", Heading(report))
                ' The address parts are joined with ", " even when they are null, which gives "9
                ' Oak Ave, , , ", and a missing phone leaves the last field empty.
                Assert.Equal({"1701|Ames|Iris|Phone|12 Main St, Springfield, IL, 62701|Report test recall|555-0171",
                              "1702|Bray|Otto|Email|9 Oak Ave, , , |Report test recall|"},
                             Shown(report, "remindersTable").Where(Function(r) r.StartsWith("170") And r.Contains("|Report test recall|")).OrderBy(Function(r) r))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PhoneListPrintHandsTheListedPatientsAndThePeriod()
        Connect()
        Sql("set identity_insert patient on; insert into patient (patient_id, last_name, first_name, sex, date_of_birth, address_1, city, state, zip, phone_1) values " &
             "(1703, 'Cole', 'Nina', 'Female', '1975-02-03', '3 Pine Rd', 'Austin', 'TX', '73301', '555-0173'); set identity_insert patient off")
        Using screen As New GeneratePatientLists()
            screen.Show()
            ' Search fills the list before printing.
            Find(Of Button)(screen, "pbSearch").PerformClick()
            ' With dates included, the heading carries the reporting period built from the two
            ' pickers' short dates.
            Find(Of CheckBox)(screen, "cbIncludeDate").Checked = True
            Find(Of Button)(screen, "pbPrint").PerformClick()
            Using report = Application.OpenForms.OfType(Of SchedulerShared.ReportViewer)().Last()
                Dim pickers = {"dtpFromDate", "dtpToDate"}.Select(Function(n) Find(Of DateTimePicker)(screen, n).Value.ToShortDateString).ToArray()
                Assert.Equal("PatientPhoneListReport|@reportingDate: Reporting Period:  " & pickers(0) & "  through  " & pickers(1), Heading(report))
                ' Street and city sit on separate lines inside one address field.
                Assert.Contains("1703|Cole|Nina|1975-02-03|Female|3 Pine Rd" & vbCrLf & "Austin, TX 73301|555-0173", Shown(report, "PatientTable"))
            End Using
        End Using
    End Sub

End Class
