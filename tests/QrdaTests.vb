' Integration tests for the QRDA builder and the Quality Reporting screen. MakeRows seeds a shared
' database once with a provider, an office, value set rows and five patients. The tests then drive
' the screen through its named controls and check the metrics grid, the cqm_qrda1_list rows and
' the XML files written to a fresh temp folder. Later tests add rows on top of the shared ones, so
' each test picks a date range (2014, 2015 or 2030) that isolates the rows it means to count. Load
' keeps the parsed file in the shared LoadedDoc, and Count and the later assertions query
' whichever file was loaded last. The final test builds a Category III document with QDACreator
' directly, without the screen.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports Xunit
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.chirowrite.qrdabuilder
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>The QRDA builder's documents and the Quality Reporting screen on rows made here.</summary>
Public Class QrdaTests

    Private Const ProviderId As Integer = 1101
    ''' <summary>
    ''' Every visit MakeRows creates falls in 2014, so FromDate to ToDate covers all of them.
    ''' </summary>
    Private Shared ReadOnly FromDate As New Date(2014, 1, 1)
    Private Shared ReadOnly ToDate As New Date(2014, 12, 31)

    ''' <summary>A visit of the patient on the case, charged with that CPT code, with an empty quality measure row.</summary>
    Private Shared Function Visit(ByVal patientId As Integer, ByVal caseId As Integer, ByVal day As Date, ByVal cpt As String) As Integer
        ' The new visit's id is read back as the largest visit_id, which is this insert's id only
        ' while the tests are the sole writers to visits.
        Sql("insert into visits (patient_id, case_id, visit_date) values (@p0, @p1, @p2)", patientId, caseId, day)
        Dim visitId As Integer = CInt(Sql("select max(visit_id) from visits"))
        ' The CPT code row is reused when it already exists, with min picking the lowest id among
        ' duplicates. With no match, min over no rows gives DBNull and a row is inserted: the
        ' first 99213 visit creates it and later ones reuse it.
        Dim cptId As Object = Sql("select min(cpt_code_id) from cpt_codes where cpt_code = @p0", cpt)
        If cptId Is DBNull.Value Then
            Sql("insert into cpt_codes (cpt_code) values (@p0)", cpt)
            cptId = Sql("select max(cpt_code_id) from cpt_codes")
        End If
        Sql("insert into phys_exam_charges (visit_id, cpt_code_id) values (@p0, @p1)", visitId, cptId)
        ' The empty quality measure row is what callers later fill in with updates keyed by the
        ' returned visit id.
        Sql("insert into phys_exam_quality_measures (visit_id) values (@p0)", visitId)
        Return visitId
    End Function

    Private Shared Sub Diagnose(ByVal visitId As Integer, ByVal code As String)
        ' The next diagnostic_id is max + 1, with isnull turning an empty table into 0 + 1 = 1.
        ' Each call adds a new code row even when the same code was added before.
        Dim diagnosticId As Integer = CInt(Sql("select isnull(max(diagnostic_id), 0) + 1 from diagnostic_codes"))
        Sql("insert into diagnostic_codes (diagnostic_id, code) values (@p0, @p1)", diagnosticId, code)
        Sql("insert into phys_exam_diagnosis (visit_id, diagnostic_id) values (@p0, @p1)", visitId, diagnosticId)
    End Sub

    ''' <summary>A patient with a case for the test provider, insured by the payer with that source of payment code.</summary>
    Private Shared Function Patient(ByVal first As String, ByVal sex As String, ByVal born As Date, ByVal race As String, ByVal ethnicityId As Integer, ByVal sop As String, ByRef caseId As Integer) As Integer
        ' Every patient gets the last name 'Qrda' and the same phone and address, so the tests
        ' tell patients apart only by first name and id.
        Sql("insert into patient (first_name, last_name, sex, date_of_birth, race, ethnicity_id, phone_1, address_1, city, state, zip) " &
             "values (@p0, 'Qrda', @p1, @p2, @p3, @p4, '504-555-0101', '12 Oak St', 'Metairie', 'LA', '70001')", first, sex, born, race, ethnicityId)
        Dim patientId As Integer = CInt(Sql("select max(patient_id) from patient"))
        ' The insurance id is derived as patientId + 9000 (patient 17 gets 9017), so each patient
        ' has a separate insurance row. The sop string refers to the cqm_sop_codes rows '1' and
        ' '5' made in MakeRows.
        Sql("insert into insurance (insurance_id, sop_id) values (@p0, @p1)", patientId + 9000, sop)
        Sql("insert into cases (patient_id, provider_id, insurance_id) values (@p0, @p1, @p2)", patientId, ProviderId, patientId + 9000)
        ' caseId is passed back ByRef so a caller can hand the new case to Visit right after
        ' creating the patient.
        caseId = CInt(Sql("select max(case_id) from cases"))
        Return patientId
    End Function

    ' The schema's ethnicity rows.
    Private Const NotHispanic As Integer = 1
    ''' <summary>
    ''' These ethnicity ids must match rows the schema already holds, since nothing here inserts
    ''' them.
    ''' </summary>
    Private Const Hispanic As Integer = 2

    ''' <summary>
    ''' bRows is shared across tests, so the seed rows are made once per process. MakeRows calls
    ''' Connect before checking the flag, so every test is connected even when the rows already
    ''' exist.
    ''' </summary>
    Private Shared bRows As Boolean
    ''' <summary>
    ''' The patient ids are kept for the per-patient file names qrda1_&lt;id&gt;_*.xml and for the
    ''' cqm_qrda1_list queries.
    ''' </summary>
    Private Shared Ada, Bob, Cy, Dee, Fay As Integer

    ''' <summary>
    ''' Connects and makes, once, the rows the screen's jobs run on: the provider, the office, the
    ''' value sets and the patients seen by the provider in 2014. Ada (73, White, not Hispanic,
    ''' Medicare) had her pneumococcal vaccine and a fall screening; Bob (68, Black, Hispanic,
    ''' private insurance) has a medical reason not to be screened; Cy (53, Asian) is diabetic and
    ''' lost his left foot in February and his right foot in June; Dee (79) was seen at a nursing facility;
    ''' Fay (29) has hypertension and became pregnant in July.
    ''' </summary>
    Private Shared Sub MakeRows()
        Connect()
        If bRows Then Return
        bRows = True
        Dim caseId, visitId As Integer
        ' The provider and the office are inserted without an existence check and under the same
        ' id.
        Sql("insert into providers (provider_id, npi, first_name, last_name, tax_ein_no) values (@p0, '1234567893', 'Ann', 'Qrda', '72-1234567')", ProviderId)
        Sql("insert into offices (office_id, name, address1, city, state, zip, phone1) values (@p0, 'Qrda Office', '1 Main St', 'Metairie', 'LA', '70001', '504-555-0100')", ProviderId)
        ' The source of payment codes are inserted only when absent, so a database that already
        ' holds them keeps a single row for each.
        Sql("if not exists (select * from cqm_sop_codes where sop_id = '1') insert into cqm_sop_codes (sop_id, description) values ('1', 'MEDICARE')")
        Sql("if not exists (select * from cqm_sop_codes where sop_id = '5') insert into cqm_sop_codes (sop_id, description) values ('5', 'PRIVATE HEALTH INSURANCE')")
        ' Each row holds the cms id, code, code system, value set name, value set OID and
        ' description, in the column order of the insert below. The office visit code 99213 is
        ' listed once for each measure so that each measure's population can match it.
        For Each row As String() In {
            New String() {"127", "99213", "CPT", "Office Visit", "2.16.840.1.113883.3.464.1003.101.12.1001", "Office visit"},
            New String() {"127", "33", "CVX", "Pneumococcal Vaccine", "2.16.840.1.113883.3.464.1003.110.12.1027", "Pneumococcal polysaccharide vaccine"},
            New String() {"139", "99213", "CPT", "Office Visit", "2.16.840.1.113883.3.464.1003.101.12.1001", "Office visit"},
            New String() {"138", "99213", "CPT", "Office Visit", "2.16.840.1.113883.3.464.1003.101.12.1001", "Office visit"},
            New String() {"139", "99304", "CPT", "Nursing Facility Visit", "2.16.840.1.113883.3.464.1003.101.12.1012", "Nursing facility visit"},
            New String() {"139", "73830-2", "LOINC", "Falls Screening", "2.16.840.1.113883.3.464.1003.118.12.1028", "Fall risk assessment"},
            New String() {"139", "183932001", "SNOMEDCT", "Medical Reason", "2.16.840.1.113883.3.526.3.1007", "Procedure contraindicated"},
            New String() {"123", "99213", "CPT", "Office Visit", "2.16.840.1.113883.3.464.1003.101.12.1001", "Office visit"},
            New String() {"123", "250.00", "ICD9CM", "Diabetes", "2.16.840.1.113883.3.464.1003.103.12.1001", "Diabetes mellitus"},
            New String() {"123", "896.0", "ICD9CM", "Left Foot Amputee", "2.16.840.1.113883.3.464.1003.113.12.1059", "Amputation of left foot"},
            New String() {"123", "896.1", "ICD9CM", "Right Foot Amputee", "2.16.840.1.113883.3.464.1003.113.12.1060", "Amputation of right foot"},
            New String() {"165", "99213", "CPT", "Office Visit", "2.16.840.1.113883.3.464.1003.101.12.1001", "Office visit"},
            New String() {"165", "401.9", "ICD9CM", "Essential Hypertension", "2.16.840.1.113883.3.464.1003.104.12.1011", "Essential hypertension"},
            New String() {"165", "V22.2", "ICD9CM", "Pregnancy", "2.16.840.1.113883.3.526.3.378", "Pregnant state"}}
            ' The codes.. prefix names another database on the same server. The cms id is stored
            ' as an integer.
            Sql("insert into codes..cqm_value_sets (cms_id, code, code_system, value_set_name, value_set_oid, description) values (@p0, @p1, @p2, @p3, @p4, @p5)",
                 CInt(row(0)), row(1), row(2), row(3), row(4), row(5))
        Next

        Ada = Patient("Ada", "Female", New Date(1940, 5, 2), "White", NotHispanic, "1", caseId)
        visitId = Visit(Ada, caseId, New Date(2014, 3, 10), "99213")
        ' These updates fill the quality measure row Visit made. Pneumonia code 33 and the fall
        ' assessment 'Y' match Ada's CVX value set row and her fall screening.
        Sql("update phys_exam_quality_measures set pneumonia_code = 33, fall_assessment_today = 'Y' where visit_id = @p0", visitId)

        Bob = Patient("Bob", "Male", New Date(1945, 8, 9), "Black or African American", Hispanic, "5", caseId)
        visitId = Visit(Bob, caseId, New Date(2014, 4, 1), "99213")
        ' Bob's exception code equals the SNOMEDCT code of the Medical Reason value set row.
        Sql("update phys_exam_quality_measures set fall_exception_code = 183932001 where visit_id = @p0", visitId)

        Cy = Patient("Cy", "Male", New Date(1960, 7, 7), "Asian", NotHispanic, "5", caseId)
        ' Each diagnosis goes on its own visit, using the id Visit returns. Cy's diabetes is dated
        ' February 3, his left foot amputation February 17 and his right foot amputation June 2.
        Diagnose(Visit(Cy, caseId, New Date(2014, 2, 3), "99213"), "250.00")
        Diagnose(Visit(Cy, caseId, New Date(2014, 2, 17), "99213"), "896.0")
        Diagnose(Visit(Cy, caseId, New Date(2014, 6, 2), "99213"), "896.1")

        Dee = Patient("Dee", "Female", New Date(1935, 1, 20), "White", NotHispanic, "1", caseId)
        ' Dee's visit is charged only with 99304, which the value sets list only under CMS 139.
        Visit(Dee, caseId, New Date(2014, 5, 5), "99304")

        Fay = Patient("Fay", "Female", New Date(1985, 3, 3), "White", NotHispanic, "5", caseId)
        ' Fay's hypertension visit (May 12) comes before her pregnancy visit (July 1).
        Diagnose(Visit(Fay, caseId, New Date(2014, 5, 12), "99213"), "401.9")
        Diagnose(Visit(Fay, caseId, New Date(2014, 7, 1), "99213"), "V22.2")
    End Sub

    ''' <summary>A fresh folder as mu_setup.ccr_path, where the screen saves its files.</summary>
    Private Shared Function ReportFolder() As String
        ' A random name under the temp folder gives each test its own empty folder; the last
        ' assertion of the empty-range test depends on it starting empty.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ' The update has no where clause, so every mu_setup row gets the new path.
        Sql("update mu_setup set ccr_path = @p0", folder)
        Return folder
    End Function

    ''' <summary>Opens the screen on the test provider and office for the range, with Generate Files as given.</summary>
    Private Shared Function OpenScreen(ByVal fromDay As Date, ByVal toDay As Date, ByVal generateFiles As Boolean) As QualityReporting
        Dim screen As New QualityReporting()
        ' Show raises the form's Load before any control is set below, so the values written here
        ' come last.
        screen.Show()
        Find(Of DateTimePicker)(screen, "dtpFromDate").Value = fromDay
        Find(Of DateTimePicker)(screen, "dtpToDate").Value = toDay
        ' The combo's SelectedValue is set as the id's text, and the office combo uses the same id
        ' because the office shares the provider's id.
        Find(Of Melralin.Solutions.swWindowControls.swComboBox)(screen, "cmbProvider").SelectedValue = ProviderId.ToString
        Find(Of Melralin.Solutions.swWindowControls.swComboBox)(screen, "cmbOffice").SelectedValue = ProviderId.ToString
        ' cbSingleFile is the Generate Files box; the first test sets it so that Get Metrics
        ' itself writes the files.
        Find(Of CheckBox)(screen, "cbSingleFile").Checked = generateFiles
        Return screen
    End Function

    ''' <summary>The grid row of a measure: eligible, met, excluded and rate (percent).</summary>
    Private Shared Function MetricRow(ByVal screen As QualityReporting, ByVal cms As String) As String
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(screen, "fgQualityMetrics")
        ' The loop starts at 1 to skip the header row. The comma after the number keeps "CMS No:
        ' 12" from matching a row for 127.
        For i As Integer = 1 To grid.Rows.Count - 1
            If CStr(grid(i, 0)).Contains("CMS No: " & cms & ",") Then
                ' The rate cell is formatted with no decimals (50.0 becomes "50"), giving strings
                ' such as "2 1 0 50". When no row matches, the function returns Nothing, which
                ' fails the Equal assertions.
                Return String.Join(" ", grid(i, 1), grid(i, 2), grid(i, 3), CDec(grid(i, 4)).ToString("0"))
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The documents use the HL7 v3 default namespace, and XPath can match those elements only
    ''' through a registered prefix, which here is h.
    ''' </summary>
    Private Shared Function Load(ByVal file As String) As XmlNamespaceManager
        Dim doc As New XmlDocument()
        doc.Load(file)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("h", "urn:hl7-org:v3")
        ns.AddNamespace("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        ns.AddNamespace("sdtc", "urn:hl7-org:sdtc")
        ' LoadedDoc is replaced on each Load, so queries after a Load read the new file.
        LoadedDoc = doc
        Return ns
    End Function
    Private Shared LoadedDoc As XmlDocument

    ''' <summary>The aggregate count of a population (IPP, DENEXCEP, ...) of a measure, or of one of its strata.</summary>
    Private Shared Function Count(ByVal ns As XmlNamespaceManager, ByVal versionId As String, ByVal population As String, Optional ByVal stratum As String = Nothing) As String
        ' The path finds the measure's organizer by its reference's external document id, then the
        ' population observation by its value code. With a stratum, it steps into the nested
        ' observation whose value code is that stratum.
        Dim data As String = "//h:organizer[h:reference/h:externalDocument/h:id/@extension='" & versionId & "']/h:component/h:observation[h:value/@code='" & population & "']"
        If stratum IsNot Nothing Then data &= "/h:entryRelationship/h:observation[h:value/@code='" & stratum & "']"
        ' The count is the value of the nested observation with this template. A missing node
        ' returns Nothing, as the M stratum does in the last test.
        Dim node As XmlNode = LoadedDoc.SelectSingleNode(data & "/h:entryRelationship/h:observation[h:templateId/@root='2.16.840.1.113883.10.20.27.3.3']/h:value/@value", ns)
        Return If(node Is Nothing, Nothing, node.Value)
    End Function

    ''' <summary>
    ''' These are the version specific identifiers Count matches against the external document id
    ''' extension for CMS 127 and CMS 139.
    ''' </summary>
    Private Const CMS127 As String = "40280381-3d61-56a7-013e-66a79d4a4a23"
    Private Const CMS139 As String = "40280381-3d61-56a7-013e-62684f542b66"

    <Fact>
    Public Sub GetMetricsCountsTheMeasuresAndWritesTheQrdaFiles()
        MakeRows()
        Dim folder As String = ReportFolder()
        Using screen As QualityReporting = OpenScreen(FromDate, ToDate, True)
            Assert.Empty(MessagesOf(Sub() Find(Of Button)(screen, "pbGetMetrics").PerformClick()))
            ' Eligible, met, excluded (exceptions), rate: CMS 127 is 1 of Ada and Bob; CMS 139 is
            ' Ada of the three less Bob's exception.
            Assert.Equal("2 1 0 50", MetricRow(screen, "127"))
            ' CMS 127 is 1 met of 2 eligible, or 50 percent. CMS 139 is 1 met of 3 eligible less 1
            ' exception, so 1 / 2 is also 50 percent.
            Assert.Equal("3 1 1 50", MetricRow(screen, "139"))
            ' Twelve grid rows are the header plus the 11 measures whose organizers the Category
            ' III file holds.
            Assert.Equal(12, Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(screen, "fgQualityMetrics").Rows.Count)
            ' Bob's exception is section 4 and Cy's exclusion section 3, as the Category I handlers read them.
            Assert.Equal(4, CInt(Sql("select section_type from cqm_qrda1_list where cms_id = 139 and patient_id = @p0 and section_type in (3, 4)", Bob)))
            Assert.Equal(3, CInt(Sql("select section_type from cqm_qrda1_list where cms_id = 123 and patient_id = @p0 and section_type in (3, 4)", Cy)))

            ' A second run on the open screen reports each measure once.
            Find(Of Button)(screen, "pbGetMetrics").PerformClick()
        End Using

        Dim ns As XmlNamespaceManager = Load(Path.Combine(folder, "qrda3.xml"))
        ' qrda3.xml is read after the second Get Metrics run, so exactly 11 organizers show that
        ' the rerun did not repeat any measure.
        Assert.Equal(11, LoadedDoc.SelectNodes("//h:organizer[h:templateId/@root='2.16.840.1.113883.10.20.27.3.1']", ns).Count)
        Assert.Equal("2", Count(ns, CMS127, "IPP"))
        Assert.Equal("1", Count(ns, CMS127, "NUMER"))
        Assert.Equal("1", Count(ns, CMS139, "DENEXCEP"))
        Assert.Equal("Qrda Office", LoadedDoc.SelectSingleNode("//h:representedCustodianOrganization/h:name", ns).InnerText)
        ' The initial population's strata: one woman and one man, one of each ethnicity and race,
        ' one on Medicare and one privately insured.
        For Each stratum As String In {"F", "M", "2135-2", "2186-5", "2106-3", "2054-5", "1", "5"}
            Assert.Equal("1", Count(ns, CMS127, "IPP", stratum))
        Next
        ' The file writes the performance rate as a fraction (0.5), while the grid shows the same
        ' rate as a percent (50).
        Assert.Equal("0.5", LoadedDoc.SelectSingleNode("//h:organizer[h:reference/h:externalDocument/h:id/@extension='" & CMS127 & "']/h:component/h:observation[h:code/@code='72510-1']/h:value/@value", ns).Value)

        ' Category I: one file per patient beside qrda3.xml.
        ns = Load(Directory.GetFiles(folder, "qrda1_" & Bob & "_*.xml").Single())
        ' Single above fails unless exactly one file matches Bob's id. His birth date from Patient
        ' comes out as yyyyMMdd.
        Assert.Equal("M", LoadedDoc.SelectSingleNode("//h:patient/h:administrativeGenderCode/@code", ns).Value)
        Assert.Equal("19450809", LoadedDoc.SelectSingleNode("//h:patient/h:birthTime/@value", ns).Value)
        Assert.Equal("Bob", LoadedDoc.SelectSingleNode("//h:patient/h:name/h:given", ns).InnerText)
        Assert.Equal("Qrda Office", LoadedDoc.SelectSingleNode("//h:representedCustodianOrganization/h:name", ns).InnerText)
        ' The entry count in this section is held at 10 for Bob.
        Assert.Equal(10, LoadedDoc.SelectNodes("//h:section[h:code/@code='55186-1']/h:entry", ns).Count)
        ' Bob's visit is one encounter however many measures list it; his exception a risk category.
        Assert.Equal(1, LoadedDoc.SelectNodes("//h:encounter[h:code/@code='99213']", ns).Count)
        Assert.Equal(1, LoadedDoc.SelectNodes("//h:observation[h:templateId/@root='2.16.840.1.113883.10.20.24.3.69'][h:code/@code='183932001']", ns).Count)

        ' Cy's exclusion: the amputation of his first exclusion date only.
        ns = Load(Directory.GetFiles(folder, "qrda1_" & Cy & "_*.xml").Single())
        ' Cy was excluded from CMS 123 on February 17, so only the 896.0 amputation appears, and
        ' the June 896.1 diagnosis is left out.
        Assert.Equal(1, LoadedDoc.SelectNodes("//h:observation[h:templateId/@root='2.16.840.1.113883.10.20.24.3.11'][h:value/@code='896.0']", ns).Count)
        Assert.Equal(0, LoadedDoc.SelectNodes("//h:observation[h:value/@code='896.1']", ns).Count)

        ' Dee is in CMS 139 through her nursing facility visit alone.
        ns = Load(Directory.GetFiles(folder, "qrda1_" & Dee & "_*.xml").Single())
        Assert.Equal(1, LoadedDoc.SelectNodes("//h:encounter[h:code/@code='99304']", ns).Count)

        ' Fay's CMS 165 exclusion: her pregnancy.
        ns = Load(Directory.GetFiles(folder, "qrda1_" & Fay & "_*.xml").Single())
        ' Fay's pregnancy in July falls within 2014 and appears as an exclusion observation with
        ' the same template as Cy's amputation.
        Assert.Equal(1, LoadedDoc.SelectNodes("//h:observation[h:templateId/@root='2.16.840.1.113883.10.20.24.3.11'][h:value/@code='V22.2']", ns).Count)
    End Sub

    <Fact>
    Public Sub AVisitTypedOnlyByItsSnomedCodeJoinsThePopulation()
        MakeRows()
        ' This value set row has no OID. It makes the SNOMEDCT code an office visit type for CMS
        ' 127.
        Sql("insert into codes..cqm_value_sets (cms_id, code, code_system, value_set_name) values (127, '185349003', 'SNOMEDCT', 'Office Visit')")
        Dim caseId As Integer
        ' 99999 is in no value set, so Eve can enter only through the SNOMED visit type. VB
        ' evaluates the arguments left to right, so caseId is filled by Patient before Visit reads
        ' it.
        Dim visitId As Integer = Visit(Patient("Eve", "Female", New Date(1944, 2, 2), "White", NotHispanic, "1", caseId), caseId, New Date(2015, 3, 10), "99999")
        Sql("update phys_exam_quality_measures set snomed_visit_type_id = 185349003 where visit_id = @p0", visitId)
        ' The 2015 range leaves out all the 2014 rows MakeRows made, so Eve is the only eligible
        ' patient.
        Using screen As QualityReporting = OpenScreen(New Date(2015, 1, 1), New Date(2015, 12, 31), False)
            Assert.Empty(MessagesOf(Sub() Find(Of Button)(screen, "pbGetMetrics").PerformClick()))
            ' With 1 eligible and none met, the rate is 0.
            Assert.Equal("1 0 0 0", MetricRow(screen, "127"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportAfterTheRangeIsNarrowedAddsNoEmptyRiskCategory()
        MakeRows()
        Dim folder As String = ReportFolder()
        Using screen As QualityReporting = OpenScreen(FromDate, ToDate, False)
            Assert.Empty(MessagesOf(Sub() Find(Of Button)(screen, "pbGetMetrics").PerformClick()))
            ' Ada's pneumococcal vaccine (March 10) falls before the narrowed range.
            Find(Of DateTimePicker)(screen, "dtpFromDate").Value = New Date(2014, 4, 1)
            Assert.Empty(MessagesOf(Sub() Find(Of Button)(screen, "pbExportMetrics").PerformClick()))
        End Using
        Dim ns As XmlNamespaceManager = Load(Directory.GetFiles(folder, "qrda1_" & Ada & "_*.xml").Single())
        ' Ada's vaccine on March 10 falls outside the narrowed range, and her file must then hold
        ' no observation with this template.
        Assert.Equal(0, LoadedDoc.SelectNodes("//h:observation[h:templateId/@root='2.16.840.1.113883.10.20.24.3.69']", ns).Count)
    End Sub

    <Fact>
    Public Sub EmptyRangeGivesZeroCountsAndExportWritesNoFile()
        MakeRows()
        Dim folder As String = ReportFolder()
        Using screen As QualityReporting = OpenScreen(New Date(2030, 1, 1), New Date(2030, 12, 31), False)
            Assert.Empty(MessagesOf(Sub() Find(Of Button)(screen, "pbGetMetrics").PerformClick()))
            ' No visits fall in 2030, so every count is 0 and the rate is shown as 0 without any
            ' message box.
            Assert.Equal("0 0 0 0", MetricRow(screen, "127"))
            Assert.Empty(MessagesOf(Sub() Find(Of Button)(screen, "pbExportMetrics").PerformClick()))
        End Using
        ' Export on an empty result writes neither qrda3.xml nor any qrda1 file into the fresh
        ' folder.
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

    <Fact>
    Public Sub CatIIIHoldsEachPopulationWithItsStrataAndRate()
        ' The measure has one population: 3 denominator exclusions, split as 2 female and 1
        ' undifferentiated, all 3 under race other and Medicaid, and an empty payer list.
        Dim population As New QDACreator.PopulationCounts With {
            .PopulationType = QDACreator.ObservationPopulationInclusion.DenominatorExclusions, .PopulationCount = 3,
            .GenderFemale = 2, .GenderUndifferentiated = 1, .RaceOther = 3, .PayerMedicaid = 3, .PayersList = New ArrayList}
        ' NQF_No 56 is expected as "0056", padded to four digits.
        Dim measure As New QDACreator.QualityMeasureStats With {
            .MeasureTitle = "Diabetes Foot Exam", .CMS_No = 123, .NQF_No = 56, .VersionSpecificIdentifier = "v123",
            .VersionNeutralIdentifier = "n123", .PopulationCounts = New ArrayList From {population}, .PerformanceRate = New ArrayList From {0.25D}}
        Dim file As String = Path.GetTempFileName()
        Dim creator As New QDACreator()
        ' The period dates are passed as strings, and "1/1/2014" is expected back as 20140101.
        creator.GenerateCatIII("1/1/2014", "12/31/2014", Nothing, New QDACreator.ProviderObjStruct With {.ProviderID = "1234567893"}, Nothing, Nothing, New ArrayList From {measure})
        creator.SaveCDA(file)

        Dim ns As XmlNamespaceManager = Load(file)
        Assert.Equal("20140101", LoadedDoc.SelectSingleNode("//h:act[h:templateId/@root='2.16.840.1.113883.10.20.17.3.8']/h:effectiveTime/h:low/@value", ns).Value)
        Assert.Equal("1234567893", LoadedDoc.SelectSingleNode("/h:ClinicalDocument/h:author/h:assignedAuthor/h:id/@extension", ns).Value)
        Assert.Equal("0056", LoadedDoc.SelectSingleNode("//h:externalDocument/h:id[@root='2.16.840.1.113883.3.560.1']/@extension", ns).Value)
        Assert.Equal("3", Count(ns, "v123", "DENEX"))
        Assert.Equal("2", Count(ns, "v123", "DENEX", "F"))
        Assert.Equal("1", Count(ns, "v123", "DENEX", "UN"))
        Assert.Equal("3", Count(ns, "v123", "DENEX", "2131-1"))
        ' With no payer list the fixed payer groups are written; empty strata are left out.
        Assert.Equal("3", Count(ns, "v123", "DENEX", "2"))
        ' GenderMale is left at zero, and no male stratum is written, so Count returns Nothing.
        Assert.Null(Count(ns, "v123", "DENEX", "M"))
        ' The 0.25D rate is written as "0.25".
        Assert.Equal("0.25", LoadedDoc.SelectSingleNode("//h:observation[h:code/@code='72510-1']/h:value/@value", ns).Value)
    End Sub

End Class
