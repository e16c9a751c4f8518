' Drives the public health export screens through their own controls and checks what they show,
' the HL7 files they write and the rows they save. Seed fills the database once per test process,
' and every test calls it first, so the tests can run in any order. The tests then open a list
' window, click through to the report or edit window, and read the grids and messages. The tests
' pin the export time by writing the screen's private messageDT field, so that the surveillance
' file name and the HL7 time stamps can be predicted; the vaccination export is checked against
' the run time it saves instead. Every file lands in the one folder that Seed puts in mu_setup.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports C1.Win.C1FlexGrid
Imports Xunit
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>The public health exports: syndromic surveillance (ADT^A01) and immunizations (VXU^V04).</summary>
Public Class HealthTests

    ''' <summary>
    ''' Shared by all the tests of the class. It is set only after every insert has run, so a Seed
    ''' that fails partway is tried again by the next test.
    ''' </summary>
    Private Shared bSeeded As Boolean
    ''' <summary>The export time the tests give a report window: a fixed afternoon time today.</summary>
    Private Shared ReadOnly ExportTime As Date = Today.AddHours(14).AddMinutes(5).AddSeconds(9)
    ''' <summary>
    ''' Two days back at 14:30, inside the last-week range that RunSurveillance picks. The second
    ''' patient's visits fall a day later, still inside it, and PV1-44 expects this date followed by
    ''' 1430.
    ''' </summary>
    Private Shared ReadOnly VisitTime As Date = Today.AddDays(-2).AddHours(14).AddMinutes(30)
    ''' <summary>
    ''' Three days back at 10:00. The shots' start and end dates and the information statement's
    ''' presented date all use it, so RXA, OBX and the funding OBX expect its yyyyMMdd.
    ''' </summary>
    Private Shared ReadOnly ShotTime As Date = Today.AddDays(-3).AddHours(10)

    ''' <summary>Connects once and inserts the rows of both exports, each folder setting pointing at a fresh folder (no trailing separator).</summary>
    Private Shared Sub Seed()
        ' Later calls skip the inserts, which use fixed ids that would collide if they ran again.
        If bSeeded Then Return
        Connect()
        ' A random name under the temp folder gives each process an empty folder, so the file
        ' counts and names the tests read are their own.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ' Updates the single setup row when one exists; when the update touches no row, one is
        ' inserted. Both paths get the same folder, so Folder serves both exports.
        If dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, "update mu_setup set surveillance_path = @p0, immunization_path = @p0", New SqlParameter("@p0", folder)) = 0 Then
            Sql("insert into mu_setup (surveillance_path, immunization_path) values (@p0, @p0)", folder)
        End If
        ' Surveillance: patient 1501 has a visit with J10.1 and R50.9, patient 1502 one with R50.9 (visit 33502) and one with M54.5.
        Sql("insert into offices (office_id, name) values (1501, 'Lakeside Office')")
        ' Provider 1501's NPI 1234567893 appears in MSH-4 and EVN. Provider 1502 has no NPI and is
        ' the administering provider of the flu shot.
        Sql("insert into providers (provider_id, first_name, last_name, initial, upin, npi) values (1501, 'Carl', 'Diaz', 'M', 'U1501', '1234567893'), (1502, 'Ada', 'Baker', 'C', null, null)")
        ' Identity insert lets the rows take fixed ids that the later rows and assertions refer
        ' to.
        Sql("set identity_insert cases on; insert into cases (case_id, patient_id, office_id, provider_id) values (1501, 1501, 1501, 1501), (1502, 1502, 1501, 1501); set identity_insert cases off")
        Sql("set identity_insert patient on; insert into patient (patient_id, first_name, last_name, date_of_birth, sex, race, ethnicity_id, zip, state, county_code) values " &
             "(1501, 'Tom', 'Hale', '1980-05-06', 'Male', 'Black or African American', 2, '70112', 'LA', '071'), " &
             "(1502, 'Una', 'Park', '1990-01-02', 'Female', 'Asian', 1, '70115', 'LA', '071'); set identity_insert patient off")
        Sql("insert into diagnostic_codes (diagnostic_id, code, description, status, is_icd10) values " &
             "(1501, 'J10.1', 'Influenza with respiratory manifestations', 'Active', 'Y'), (1502, 'R50.9', 'Fever, unspecified', 'Active', 'Y'), (1503, 'M54.5', 'Low back pain', 'Active', 'Y')")
        ' Visit 1503 has only M54.5, which no test searches for. The grid therefore expects visits
        ' 1501, 1501 and 33502.
        Sql("set identity_insert visits on; insert into visits (visit_id, patient_id, case_id, visit_date) values (1501, 1501, 1501, @p0), (33502, 1502, 1502, @p1), (1503, 1502, 1502, @p1); set identity_insert visits off",
             VisitTime, VisitTime.AddDays(1))
        ' Visit 1501 has both searched codes, which gives it two grid rows and two HL7 messages.
        Sql("insert into phys_exam_diagnosis (visit_id, diagnostic_id) values (1501, 1501), (1501, 1502), (33502, 1502), (1503, 1503)")
        ' Immunizations: patient 1511 had flu (CVX 141, uncertain formulation 88, with its information statement) and hepatitis B (CVX 8),
        ' given by different providers, and two historical flu records; patient 1512, of no recorded ethnicity, hepatitis B.
        Sql("insert into external_entities (facility_id, facility_name, facility_code, facility_app) values (1511, 'State Registry', 'SR1511', 'IIS')")
        Sql("insert into relationship_codeset (relationship_codeset_id, code_value, description) values (1511, 'MTH', 'Mother')")
        ' Patient 1511's address, phone, next of kin and mother's maiden name feed the PID, PD1
        ' and NK1 segments. Patient 1512 leaves every one of these columns null.
        Sql("set identity_insert patient on; insert into patient (patient_id, first_name, last_name, date_of_birth, sex, race, ethnicity_id, address_1, city, state, zip, phone_1, " &
             "kin_first_name, kin_last_name, kin_relationship, kin_address, kin_city, kin_state, kin_zip_code, kin_area_code, kin_local_number, mother_maiden_name, mother_given_name) values " &
             "(1511, 'Lia', 'Moss', '2015-07-08', 'Female', 'White', 1, '12 Elm St', 'Metairie', 'LA', '70001', '(504) 555-0142', " &
             "'Eve', 'Moss', 1511, '12 Elm St', 'Metairie', 'LA', '70001', '504', '5550142', 'Dubois', 'Eve'), " &
             "(1512, 'Max', 'Reed', '2016-02-03', 'Male', 'White', null, null, null, null, null, null, null, null, null, null, null, null, null, null, null, null, null); set identity_insert patient off")
        ' Vaccine 1511 is CVX 150 with uncertain formulation 88. The flu shot's information
        ' statement OBX reports that 88 rather than 150.
        Sql("insert into vaccine_codes (vaccine_id, short_description, cvx_code, uncertain_formulation_cvx) values " &
             "(1511, 'Influenza, injectable, quadrivalent', '150', 88), (1512, 'Hep B, adolescent or pediatric', '8', null), (1513, 'Influenza, unspecified formulation', '88', null)")
        Sql("insert into vaccine_group_name (uncertain_formulation_cvx, description) values (88, 'Influenza')")
        ' The edition date becomes the published OBX value 20230806. The publication_presented row
        ' links it to vaccination 1511 on ShotTime.
        Sql("insert into VISBarcodes (vis_barcodes_id, edition_date) values (1511, '2023-08-06')")
        Sql("insert into publication_presented (vis_barcodes_id, vaccination_id, date_presented, vaccine_group_name, uncertain_formulation_cvx) values (1511, 1511, @p0, 'Influenza', 88)", ShotTime)
        ' Body site 1511 is the flu shot's Left Arm and 1512 the hepatitis B shot's Right Thigh,
        ' as the RXR segments expect.
        Sql("insert into body_site (body_site_id, code_value, description) values (1511, 'LA', 'Left Arm'), (1512, 'RT', 'Right Thigh')")
        Sql("insert into route_code_set (route_code_set_id, code_value, description) values (1511, 'C28161', 'Intramuscular')")
        Sql("insert into financial_class_codeset (financial_class_codeset_id, code_value, description) values (1511, 'V02', 'VFC eligible - Medicaid/Medicaid Managed Care')")
        Sql("insert into immunization_information_source (immunization_information_source_id, code_value, description) values (1511, '00', 'New immunization record')")
        Sql("insert into employees (employee_id, first_name, last_name) values (1511, 'Nora', 'Reyes')")
        ' Each array holds the vaccination id, vaccine id, lot, manufacturer name, MVX code, body
        ' site, administering provider and patient, in that order. The SQL parameters take them
        ' out of this order: the patient is @p9 and the administering provider is @p8.
        For Each shot In {({1511, 1511, "FL123", "Sanofi Pasteur", "PMC", 1511, 1502, 1511}), ({1512, 1512, "HB456", "Merck and Co., Inc.", "MSD", 1512, 1501, 1511}),
                          ({1515, 1512, "HB789", "Merck and Co., Inc.", "MSD", 1512, 1501, 1512})}
            ' Every shot shares office 1501, route, funding class, information source, employee
            ' 1511 and ordering provider 1501. Only the administering provider differs, which
            ' gives each RXA its own provider while the ORC stays the same. @p7 builds filler
            ' order numbers such as V1511^CW.
            Sql("insert into patient_vaccinations (vaccination_id, patient_id, vaccine_id, office_id, start_dt, end_dt, vaccination_lot, injection_amount, injection_units, injection_units_type, " &
                 "vaccine_manufacturer, vaccine_manufacturer_id, injection_site_text, injection_route_text, financial_class, immunization_information_source_id, employee_id, provider_id, " &
                 "administering_provider_id, administering_pr_authority, ordering_pr_authority, entering_pr_authority, assigning_authority, order_control, filler_order_number, " &
                 "immunization_registry_status, immunization_registry_status_effective_date, publicity_code_effective_date, substance_expiration_date, reminder_pref, completion_status, historical_record) " &
                 "values (@p0, @p9, @p1, 1501, @p2, @p2, @p3, '0.5', 'mL', 'mL', @p4, @p5, @p6, 1511, 1511, 1511, 1511, 1501, @p8, 'NIST-AA-1', 'NIST-AA-1', 'NIST-AA-1', 'NIST MPI', 'RE', @p7, " &
                 "'Active', '2015-07-08', '2015-07-08', '2026-12-31', 'Reminder/Recall', 'Completed', 'N')",
                 shot(0), shot(1), ShotTime, shot(2), shot(3), shot(4), shot(5), "V" & shot(0) & "^CW", shot(6), shot(7))
        Next
        ' Two historical flu records of patient 1511 with only the minimal columns. They end the
        ' VXU message as a bare ORC and RXA each.
        Sql("insert into patient_vaccinations (vaccination_id, patient_id, vaccine_id, office_id, start_dt, provider_id, historical_record) values " &
             "(1513, 1511, 1511, 1501, '2021-10-04', 1501, 'Y'), (1514, 1511, 1511, 1501, '2022-10-11', 1501, 'Y')")
        ' Set only after every insert succeeds.
        bSeeded = True
    End Sub

    ''' <summary>
    ''' Reads the folder that Seed saved, which both exports write to.
    ''' </summary>
    Private Shared Function Folder() As String
        Return CStr(New SqlCommand("select surveillance_path from mu_setup", swglobals.gDBConnection1).ExecuteScalar())
    End Function

    ''' <summary>
    ''' Takes the last open form of type T, the window just opened by a click. Last throws when no
    ''' such form is open, which fails the test.
    ''' </summary>
    Private Shared Function Opened(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>Sets the time a report window stamps its export with.</summary>
    Private Shared Sub SetExportTime(ByVal screen As Form)
        ' Reflection reaches the private instance field. A screen without messageDT makes GetField
        ' return Nothing, and the SetValue call then fails.
        screen.GetType().GetField("messageDT", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(screen, ExportTime)
    End Sub

    ''' <summary>
    ''' A String names a column and an Integer gives its index. For example, Cells(reports, 2, 1, 4,
    ''' 5) returns columns 1, 4 and 5 of row 2 as text.
    ''' </summary>
    Private Shared Function Cells(ByVal grid As C1FlexGrid, ByVal row As Integer, ByVal ParamArray cols As Object()) As String()
        Return cols.Select(Function(col) CStr(If(TypeOf col Is String, grid(row, CStr(col)), grid(row, CInt(col))))).ToArray()
    End Function

    ''' <summary>
    ''' Starts at row 1 to skip the header row. A grid holding only its header gives an empty array,
    ''' since Range(1, 0) is empty.
    ''' </summary>
    Private Shared Function Column(ByVal grid As C1FlexGrid, ByVal col As Object) As String()
        Return Enumerable.Range(1, grid.Rows.Count - 1).Select(Function(r) CStr(If(TypeOf col Is String, grid(r, CStr(col)), grid(r, CInt(col))))).ToArray()
    End Function

    ''' <summary>Opens the report window for the codes typed in the ICD code box, one by one, and runs it for the last week.</summary>
    Private Shared Function RunSurveillance(ByVal report As HealthSurveillanceReport, ByVal ParamArray codes As String()) As SurveillanceReportGen
        ' The available-codes grid is read once, and each typed code refilters it in place.
        Dim available = Find(Of C1FlexGrid)(report, "fgAvailableCodes")
        For Each code In codes
            Dim box = Find(Of TextBox)(report, "txtIcdCode")
            box.Text = code
            ' OnKeyUp is protected, so it is invoked by reflection to run the box's KeyUp handling
            ' as if a key were typed.
            GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.D1)})
            ' Row 1 is the first match under the header. The typed code is taken to list itself
            ' first.
            available.Row = 1
            available.RowSel = 1
            Find(Of Button)(report, "btnAdd").PerformClick()
        Next
        ' The range from a week back to today covers VisitTime and the visits a day after it.
        Find(Of DateTimePicker)(report, "dtpFromDate").Value = Today.AddDays(-7)
        Find(Of DateTimePicker)(report, "dtpToDate").Value = Today
        Find(Of Button)(report, "pbRun").PerformClick()
        ' Clicking Run opens the results window, which Opened returns as the newest of its type.
        Return Opened(Of SurveillanceReportGen)()
    End Function

    <Fact>
    Public Sub SurveillanceListsThePastExportsOfTheDateRange()
        Seed()
        ' Report 1501 ran 30 days ago at 09:00 and report 1502 two years ago. The first assertions
        ' show the list's opening range takes in the first but not the second.
        Sql("insert into surveillance_reports (surveillance_report_id, run_dt, description, report_filename, diagnosis_codes) values " &
             "(1501, @p0, 'Flu week', 'sur_a.hl7', 'J10.1'), (1502, @p1, 'Old', 'sur_b.hl7', 'R50.9')", Today.AddDays(-30).AddHours(9), Today.AddYears(-2))
        Using list As New HealthSurveillance()
            list.Show()
            Dim reports = Find(Of C1FlexGrid)(list, "fgReports")
            Assert.Contains("sur_a.hl7", Column(reports, 3))
            Assert.DoesNotContain("sur_b.hl7", Column(reports, 3))
            ' Setting the from date refills the grid, after which the two-year-old report is
            ' listed ahead of the newer one.
            Find(Of DateTimePicker)(list, "dtpFromDate").Value = Today.AddYears(-3)
            Dim files = Column(reports, 3).ToList()
            Assert.True(files.IndexOf("sur_b.hl7") < files.IndexOf("sur_a.hl7"))
            ' Column starts at grid row 1, so a list index plus one gives the grid row.
            Dim row As Integer = files.IndexOf("sur_a.hl7") + 1
            Assert.Equal({Today.AddDays(-30).ToShortDateString(), "Flu week", "J10.1"}, Cells(reports, row, 1, 4, 5))
        End Using
    End Sub

    <Fact>
    Public Sub SurveillanceExportWritesAnAdtA01OfTheVisitAndListsIt()
        Seed()
        Using list As New HealthSurveillance()
            list.Show()
            Find(Of Button)(list, "pbNew").PerformClick()
            ' Both codes are added, so the results list every visit in the week that has either
            ' diagnosis.
            Using report = Opened(Of HealthSurveillanceReport)(), results = RunSurveillance(report, "J10.1", "R50.9")
                Dim grid = Find(Of C1FlexGrid)(results, "fgResults")
                Assert.Equal({"1501", "1501", "1502"}, Column(grid, "patient_id"))
                Assert.Equal({"1501", "1501", "33502"}, Column(grid, "visit_id"))
                ' Visit 1501's two diagnoses may come in either order, so the first two rows are
                ' sorted before comparing.
                Assert.Equal({"J10.1 - Influenza with respiratory manifestations", "R50.9 - Fever, unspecified"}, Column(grid, 4).Take(2).OrderBy(Function(s) s))
                ' Only the first row is selected, yet both messages written below are for visit
                ' 1501, one per matching diagnosis.
                grid.Row = 1
                Find(Of TextBox)(results, "txtReportDescrption").Text = "Flu and fever"
                SetExportTime(results)
                Assert.Equal({"Report generated successfully."}, MessagesOf(Sub() Find(Of Button)(results, "pbExport").PerformClick()))
            End Using

            ' The file name carries ExportTime's date and its 14:05:09 as -140509. The HL7 stamp
            ' keeps only the minutes, 1405.
            Dim fileName As String = "sur" & ExportTime.ToString("MMddyyyy") & "-140509.hl7"
            Dim stamp As String = ExportTime.ToString("yyyyMMdd") & "1405"
            Dim lines = File.ReadAllText(Path.Combine(Folder(), fileName)).Split({vbCrLf}, StringSplitOptions.None)
            ' One message per matching diagnosis of the visit, each MSH to DG1.
            Assert.Equal(16, lines.Length)
            For Each message In {lines.Take(8).ToArray(), lines.Skip(8).ToArray()}
                Dim msh = message(0).Split("|"c)
                Assert.Equal({"MSH", "^~\&", "", "1234567893^1234567893^NPI", "", "", stamp, "", "ADT^A01^ADT_A01"}, msh.Take(9))
                ' The message control id is only required to be present; its value is not
                ' compared.
                Assert.NotEqual("", msh(9))
                Assert.Equal({"P", "2.5.1"}, msh.Skip(10).Take(2))
                Assert.Equal("PH_SS-NoAck^SS Sender^2.16.840.1.114222.4.10.3^ISO", msh.Last())
                Assert.Equal("EVN||" & stamp & "|||||CarlDiaz^1234567893^NPI", message(1))
                Assert.Equal("PID|1||1501^^^^MR||^^^^^^~^^^^^^S|||M||2054-5^^CDCREC|^^^^70112^^^^071|||||||||||2135-2^^CDCREC", message(2))
                Dim pv1 = message(3).Split("|"c)
                ' PV1-19 carries the visit number and PV1-44 the visit time to the minute. The
                ' length check of 45 shows PV1-44 is the last field.
                Assert.Equal({"PV1", "1", "1501^^^^VN", VisitTime.ToString("yyyyMMdd") & "1430"}, {pv1(0), pv1(1), pv1(19), pv1(44)})
                Assert.Equal(45, pv1.Length)
                Assert.Equal({"OBX|1|CWE|SS003^^PHINQUESTION||261QU0200X^Urgent Care^NUCC||||||F",
                              "OBX|2|NM|21612-7^^LN|||a^^UCUM|||||F",
                              "OBX|3|CWE|8661-1^^LN||^^^^^^^^||||||F"}, message.Skip(4).Take(3))
            Next
            ' The two DG1 segments may come in either order, so they are sorted before comparing.
            Assert.Equal({"DG1|1||J10.1^Influenza with respiratory manifestations^I10|||W", "DG1|1||R50.9^Fever, unspecified^I10|||W"},
                         {lines(7), lines(15)}.OrderBy(Function(s) s))

            Dim saved = dbHelper.ExecuteDataset(swglobals.gDBConnection1, CommandType.Text,
                "select run_dt, description, diagnosis_codes from surveillance_reports where report_filename = @p0", New SqlParameter("@p0", fileName)).Tables(0)
            ' The saved run time equals the pinned ExportTime exactly, and the codes are stored
            ' joined by a comma and a space.
            Assert.Equal({CObj(ExportTime), "Flu and fever", "J10.1, R50.9"}, saved.Rows(0).ItemArray)
            ' The list window refreshes after the export and shows the new file.
            Assert.Contains(fileName, Column(Find(Of C1FlexGrid)(list, "fgReports"), 3))
        End Using
    End Sub

    <Fact>
    Public Sub SurveillanceAsksForADiagnosisAndADescription()
        Seed()
        Using report As New HealthSurveillanceReport()
            report.Show()
            ' Running with no code added is refused before any results window opens.
            Assert.Equal({"No Diagnosis selected."}, MessagesOf(Sub() Find(Of Button)(report, "pbRun").PerformClick()))
            Using results = RunSurveillance(report, "R50.9")
                Find(Of C1FlexGrid)(results, "fgResults").Row = 1
                ' Counts the surveillance files first, so the refused export can be shown to write
                ' none.
                Dim files = Directory.GetFiles(Folder(), "sur*").Length
                Assert.Equal({"A description must be entered to create a surveillance report."}, MessagesOf(Sub() Find(Of Button)(results, "pbExport").PerformClick()))
                Assert.Equal(files, Directory.GetFiles(Folder(), "sur*").Length)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub VaccinationListsThePastExportsOfTheDateRange()
        Seed()
        ' File names are stored with a leading backslash. Report 1511 ran 10 days ago and covers
        ' 40 days back to its run time; report 1512 is two years old.
        Sql("insert into vaccination_reports (report_id, run_dt, report_filename, from_dt, to_dt) values (1511, @p0, '\vac_a.hl7', @p1, @p0), (1512, @p2, '\vac_b.hl7', @p2, @p2)",
             Today.AddDays(-10).AddHours(16), Today.AddDays(-40), Today.AddYears(-2))
        Using list As New VacReport()
            list.Show()
            Dim reports = Find(Of C1FlexGrid)(list, "fgReports")
            Dim row As Integer = Column(reports, 3).ToList().IndexOf("\vac_a.hl7") + 1
            Assert.True(row > 0)
            ' Columns 1, 4 and 5 are the run date and the report's from and to dates.
            Assert.Equal({Today.AddDays(-10).ToShortDateString(), Today.AddDays(-40).ToShortDateString(), Today.AddDays(-10).ToShortDateString()}, Cells(reports, row, 1, 4, 5))
            Assert.DoesNotContain("\vac_b.hl7", Column(reports, 3))
        End Using
    End Sub

    <Fact>
    Public Sub VaccinationExportWritesAVxuV04OfThePatientAndListsIt()
        Seed()
        Using list As New VacReport()
            list.Show()
            Find(Of Button)(list, "pbNew").PerformClick()
            Using edit = Opened(Of VacReportEdit)()
                Dim grid = Find(Of C1FlexGrid)(edit, "fgVaccinations")
                ' The grid fills only when Update is clicked. Vaccination 1511 is then followed by
                ' 1512 and by patient 1512's vaccination 1515.
                Find(Of Button)(edit, "pbUpdate").PerformClick()
                Dim row As Integer = Column(grid, "vaccination_id").ToList().IndexOf("1511") + 1
                Assert.Equal({ShotTime.ToShortDateString(), "Lia", "Moss", "Influenza, injectable, quadrivalent", "1511", "1502"},
                             Cells(grid, row, 0, 1, 2, 3, "patient_id", "administering_provider_id"))
                Assert.Equal("1512", grid(row + 1, "vaccination_id").ToString())
                ' Reed, who has no ethnicity recorded, is listed too.
                Assert.Equal("1515", grid(row + 2, "vaccination_id").ToString())
                ' Selecting a row of patient 1511 exports that patient's vaccinations, 1511, 1512
                ' and the two historical records, but not 1515.
                grid.Row = row
                ' Facility 1511 supplies the IIS application and the State Registry name in MSH-5
                ' and MSH-6.
                Find(Of Melralin.Solutions.swWindowControls.swComboBox)(edit, "cmbFacility").SelectedValue = "1511"
                ' The window was opened the day before; the export takes the time it runs.
                edit.GetType().GetField("messageDT", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(edit, ExportTime.AddDays(-1))
                Assert.Equal({"Report created successfully."}, MessagesOf(Sub() Find(Of Button)(edit, "pbExport").PerformClick()))
            End Using

            ' The seeded vaccination reports are 10 days and 2 years old, so a run time from today
            ' on finds only the new export.
            Dim saved = dbHelper.ExecuteDataset(swglobals.gDBConnection1, CommandType.Text,
                "select run_dt, report_filename from vaccination_reports where run_dt >= @p0", New SqlParameter("@p0", Today)).Tables(0)
            Dim runAt As Date = CDate(saved.Rows(0)(0))
            Assert.InRange(runAt, Now.AddMinutes(-1), Now)
            ' The name holds the run time with an unpadded hour, then the patient id 1511. For
            ' example, a run at 9:05:07 gives -90507 after the date.
            Dim fileName As String = "\vac" & runAt.ToString("MMddyyyy-Hmmss") & "1511.hl7"
            Assert.Equal(fileName, saved.Rows(0)(1))
            Dim stamp As String = runAt.ToString("yyyyMMddHHmm")
            Dim shot As String = ShotTime.ToString("yyyyMMdd")
            ' The leading backslash makes the stored name a rooted path, which Path.Combine would
            ' take in place of the folder, so it is dropped first.
            Dim lines = File.ReadAllText(Path.Combine(Folder(), fileName.Substring(1))).Split({vbCrLf}, StringSplitOptions.None)
            ' MSH-10 is the stamp with a 0 added. The PID and NK1 segments show the seeded address
            ' and phone of patient 1511 and her kin.
            Assert.Equal({"MSH|^~\&|CHIROWRITE|Lakeside Office|IIS|State Registry|" & stamp & "||VXU^V04^VXU_V04|" & stamp & "0|P|2.5.1|||AL|ER",
                          "PID|1||1511^^^NIST MPI^MR||Moss^Lia^^^^^L|Dubois^Eve|20150708|F||2106-3^White^HL70005|12 Elm St^^Metairie^LA^70001^USA^L||^PRN^PH^^^504^5550142|||||||||2186-5^Not Hispanic or Latino^CDCREC|",
                          "PD1|||||||||||02^Reminder/Recall^HL70215|||||A|20150708|20150708|",
                          "NK1|1|Moss^Eve^^^^^L|MTH^Mother^HL70063|12 Elm St^^Metairie^LA^70001^USA^L|^PRN^PH^^^504^5550142|"}, lines.Take(4))
            ' Each vaccination: ORC, RXA (with its own administering provider), RXR and its funding OBX; the flu shot adds its information
            ' statement (uncertain formulation 88). Then an ORC and RXA for each historical record.
            Dim rxa As String = "RXA|0|1|" & shot & "|" & shot & "|{0}|0.5|mL^mL^UCUM||00^New immunization record^NIP001|{3}^^^^^NIST-AA-1|^^^Lakeside Office||||{1}|20261231|{2}^MVX|||CP|A|"
            ' Both shots carry funding class 1511, so one expected funding OBX serves both.
            Dim funding As String = "OBX|1|CE|64994-7^vaccine funding program eligibility category^LN|1|V02^VFC eligible - Medicaid/Medicaid Managed Care^HL70064||||||F|||" & shot & "|||VXC40^Eligibility captured at the immunization level^CDCPHINVS"
            ' The rxa placeholders are the vaccine, the lot, the manufacturer and the
            ' administering provider; hepatitis B's CVX 8 is written as 08. The final empty string
            ' is what Split leaves after the file's closing CRLF.
            Assert.Equal({"ORC|RE||V1511^CW|||||||1511^Reyes^Nora^^^^^^NIST-AA-1||1501^Diaz^Carl^^^^^^NIST-AA-1^L",
                          String.Format(rxa, "150^Influenza, injectable, quadrivalent^CVX", "FL123", "PMC^Sanofi Pasteur", "1502^Baker^Ada^C"),
                          "RXR|C28161^Intramuscular^HL70162|LA^Left Arm^HL70163",
                          funding,
                          "OBX|2|CE|30956-7^vaccine type^LN^^^|2|88^Influenza^CVX||||||F|",
                          "OBX|3|TS|29768-9^Date vaccine information statement published^LN^^^|2|20230806||||||F|",
                          "OBX|4|TS|29769-7^Date vaccine information statement presented^LN^^^|2|" & shot & "||||||F|",
                          "ORC|RE||V1512^CW|||||||1511^Reyes^Nora^^^^^^NIST-AA-1||1501^Diaz^Carl^^^^^^NIST-AA-1^L",
                          String.Format(rxa, "08^Hep B, adolescent or pediatric^CVX", "HB456", "MSD^Merck and Co., Inc.", "1501^Diaz^Carl^M"),
                          "RXR|C28161^Intramuscular^HL70162|RT^Right Thigh^HL70163",
                          funding,
                          "ORC|RE||IZ-783276^NDA", "RXA|0|1|20211004||88^Influenza^CVX|999|||01^Historical information - source unspecified^NIP001",
                          "ORC|RE||IZ-783276^NDA", "RXA|0|1|20221011||88^Influenza^CVX|999|||01^Historical information - source unspecified^NIP001", ""}, lines.Skip(4))
            ' The list window shows the new file after the export.
            Assert.Contains(fileName, Column(Find(Of C1FlexGrid)(list, "fgReports"), 3))
        End Using
    End Sub

End Class
