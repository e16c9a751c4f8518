' Builds HL7 2.5.1 vaccination update messages for one patient and writes each message to a file.
' PopulateReport fills fgVaccinations with the records in the picked date range. pbExport_Click
' takes the patient on that grid's current row, reads all of that patient's vaccinations, and
' appends segments built by the Make* functions to the shared Message251 string. OBX text needs a
' second query on gDBConnection1, so the export first writes numbered placeholders, parks each
' record's OBX inputs in fgOBX, closes its reader, and only then replaces each placeholder with
' the MakeOBX result. The finished text goes to a timestamped file in the folder returned by
' getVacPath, and the export is logged in vaccination_reports.
Imports System
Imports System.Xml
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Object
Imports System.IO
Imports System.Windows.Forms
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports melralin.solutions.patient
Imports melralin.solutions.swWindowControls

Public Class VacReportEdit
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    'report class to hold contents of report status
    Public Class ReportMessage
        'report parameters
        'MSH
        Public sendingFacilityID As String
        Public sendingFacilityName As String
        Public facilityLocation As String
        Public messageDT As Date
        Public eventType As String
        Public versionID As String = "2.5.1"
        Public receivingApp As String
        Public receivingFacility As String
        Public receivingFacilityCode As String

        'PID
        Public pID As Integer
        Public pFirstName As String
        Public pLastName As String
        Public pDOB As Date
        Public pSex As String
        Public pStreetAddress As String
        Public pCity As String
        Public pZip As String
        Public pState As String
        ''' <summary>
        ''' These defaults are starting values only: the export overwrites just the fields it reads
        ''' from the reader. pAddressType and the race and ethnicity code-system names keep these
        ''' values and are written by the template step.
        ''' </summary>
        Public pCountry As String = "US"
        Public pAddressType As String = "M"
        Public pAreaCode As String
        Public pPhoneNumber As String
        Public pEthnicGroup As String
        Public pEthnicCode As String
        Public pEthnicSystem As String = "HL70189"
        Public pRace As String
        Public pRaceCode As String
        Public pRaceSystem As String = "HL70005"

        'OBX segment
        Public publicityCode As String
        Public protectionIndicator As String
        Public regStatusEffectiveDt As Date
        Public pubCodeEffectiveDt As Date

        'Next of Kin
        Public setId As String
        Public kinFirstNm As String
        Public kinLastNm As String
        Public relationship_desc As String
        Public relationship_code As String
        Public kin_address As String
        Public kin_city As String
        Public kin_state As String
        Public kin_country As String
        Public kin_zip_code As String
        Public kin_area_code As String
        Public kin_local_number As String


        'ORC segment
        Public orderControl As String = "RE"
        ''' <summary>
        ''' The export replaces both ORC defaults for each new patient with whatever the row's
        ''' order_control and filler_order_number give, even when those come back empty.
        ''' </summary>
        Public fillerOrderNumber As String = "197028^DCS"

        'Provider data
        Public drId As Integer = 0
        Public drLastName As String = ""
        Public drFirstName As String = ""
        Public provId As Integer
        Public ProviderFirstName As String = ""
        Public ProviderLastName As String = ""

        Public setIdObx As String
        Public valueType As String
        Public observationId As String
        Public observationSubID As String
        Public observationValue As String
        Public observationResultST As String

        Public statement_published_date As Date
        Public statement_presentation_date As Date

        Public financial_class As String
        Public start_date As Date
        Public uncertain_formulation_cvx As Integer


        ''' <summary>
        ''' VB gives each variable in a declaration like this its own new ArrayList, so
        ''' VaccinationList and ObxList are separate lists for every ReportMessage.
        ''' </summary>
        Public VaccinationList, ObxList As New ArrayList

        'constructor
        Public Sub New()

        End Sub
        ''' <summary>
        ''' pID is set here, and the export sets it again from the same patient_id column, so both
        ''' assignments hold the same value.
        ''' </summary>
        Public Sub New(ByVal patientID As Integer)
            pID = patientID
        End Sub
        ''' <summary>
        ''' Vaccinations keep the order in which they are added, and the template loop numbers the
        ''' RXA rows in that order starting at 1.
        ''' </summary>
        Public Sub addVaccination(ByVal vac As Vaccination)
            VaccinationList.Add(vac)
        End Sub
    End Class

    'class of each vaccine given
    Public Class Vaccination
        Public vaccination_id As Integer
        Public startDT As Date
        Public endDT As Date
        ''' <summary>
        ''' cvxCode is stored as read. The one-digit zero padding and the 88 rewrite happen only in
        ''' MakeRXA, not in the template rows built from this field.
        ''' </summary>
        Public cvxCode As String
        Public codeSystem As String = "CVX"
        Public vaccination As String
        Public vAmount As String
        Public vLot As String
        Public vUnitsID As String
        Public vUnits As String
        Public vRouteCodeValue As String
        Public vRouteText As String
        Public vSiteCodeValue As String
        Public vSiteText As String
        Public vUnitsSystem As String = "UCUM"
        ''' <summary>
        ''' Both export branches overwrite the two manufacturer fields with the row's values, so an
        ''' exported Vaccination never keeps these defaults; vUnitsSystem does keep its default.
        ''' </summary>
        Public vManufacturer As String = "MERCK"
        Public vManufacturerID As String = "MSD"
        Public manufacturerIDSystem As String = "HL70227"
        Public publicity_code As String
        Public immunization_registry_status As String
        Public administered_code As String
        Public administered_notes As String
        Public substance_expiration_date As String
        Public substance_refusal_reason As String
        Public funding_eligibility_category As String
        Public vaccine_type As String
        Public route As String
        Public administration_site As String
        Public completion_status As String
        Public immunization_information_source As String
        Public immunization_information_source_desc As String
        Public immunization_information_source_code As String

        ''' <summary>
        ''' Only the CVX code is taken here; every other field starts at its default and is set by
        ''' the caller field by field.
        ''' </summary>
        Public Sub New(ByVal cvx As String)
            cvxCode = cvx
        End Sub
    End Class

    ''' <summary>
    ''' This one value feeds the MSH time, the message ID, the file name and the log row, so all
    ''' four agree for an export. Each export sets it to the time it starts.
    ''' </summary>
    Private messageDT As DateTime = DateTime.Now
    ''' <summary>
    ''' The path is joined by plain concatenation, so gApplicationExeDirectory must end in a path
    ''' separator for the file to resolve inside the templates folder.
    ''' </summary>
    Private templateName As String = gApplicationExeDirectory & "templates\HL7_vaccination_report_2.5.1.txt"
    ''' <summary>
    ''' Raised only at the end of a completed export, after the file is written and the
    ''' vaccination_reports row is inserted.
    ''' </summary>
    Public Event updateReports()

    Private obx As New ArrayList
    Dim _patientId As Integer
    ''' <summary>
    ''' Holds the whole outgoing message during one export, beginning with MSH. It still contains
    ''' the CounterX placeholders until the OBX pass replaces them, and it is cleared at the start
    ''' of every export.
    ''' </summary>
    Dim Message251 As String = ""
    ''' <summary>
    ''' GetAdministeringProvider writes these three name fields just before each MakeRXA call, and
    ''' that call reads them as arguments, so they always describe the current record.
    ''' </summary>
    Dim administering_provider_first_name As String = ""
    Dim administering_provider_last_name As String = ""
    Dim administering_provider_initial As String = ""
    Dim administering_pr_authority As String = ""
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        cmbFacility.LoadComboBox()


        ' fgOBX starts with no rows at all, so its row positions count from 0, in step with the
        ' CounterX placeholder numbers used by the export.
        Me.fgOBX.Rows.Count = 0
    End Sub


#Region "Overrides"
    ''' <summary>
    ''' Does the form's first fill. The two pickers are configured, the from-date is moved back one
    ''' month from its current value, and PopulateReport lists that range.
    ''' </summary>
    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        Me.dtpFromDate.bInitializing = False
        Me.dtpFromDate.bStayFalse = False
        Me.dtpFromDate.Format = DateTimePickerFormat.[Short]
        Me.dtpFromDate.bSkipValueChangedFormating = True
        Me.dtpToDate.bInitializing = False
        Me.dtpToDate.bStayFalse = False
        Me.dtpToDate.Format = DateTimePickerFormat.[Short]
        Me.dtpToDate.bSkipValueChangedFormating = True


        ' Setting the value raises dtpFromDate_ValueChanged, which changes the to-date only if the
        ' new from-date is later than it.
        dtpFromDate.Value = dtpFromDate.Value.AddMonths(-1)

        PopulateReport()

    End Function
    ''' <summary>
    ''' Rebuilds fgVaccinations from scratch, one grid row per vaccination whose start falls in the
    ''' picked range. Records marked Mistake and patients without a sex value are excluded. The
    ''' named columns patient_id, vaccination_id and administering_provider_id carry the keys that
    ''' the export reads from the current row.
    ''' </summary>
    Public Sub PopulateReport()
        'Needs the following fields:
        ' First name, Last name, Vaccination name, Vaccination administered date

        Dim fromDate As String
        Dim toDate As String
        Dim reportDate As Date
        Dim currentPatientID As Integer

        Dim sql As String

        ' The upper bound is the day after the to-date because BETWEEN compares against midnight.
        ' With the to-date on day D the bound is D+1 at 00:00, so a record at 16:30 on D is
        ' included, and so is one at exactly midnight starting D+1.
        Dim _toDate As Date = dtpToDate.Value.AddDays(1)

        ' Ethnicity is joined outer, so patients without one are listed too, as the export treats
        ' ethnicity as optional.
        sql = "SELECT p.first_name, p.last_name, pV.start_dt, pV.patient_id, vC.short_description, pV.vaccination_id, pV.administering_provider_id " & _
        "FROM patient p LEFT JOIN ethnicity e ON e.ethnicity_id = p.ethnicity_id, patient_vaccinations pV, vaccine_codes vC " & _
        " WHERE pV.vaccine_id = vC.vaccine_id " & _
        "AND pV.patient_id = p.patient_id " & _
        "AND completion_status != 'Mistake' "

        ' The "u" format starts with yyyy-MM-dd, so the first ten characters give a date-only
        ' literal, and the lower bound becomes midnight of the from-date.
        fromDate = dtpFromDate.Value.Date.ToString("u").Substring(0, 10)
        toDate = _toDate.ToString("u").Substring(0, 10)

        sql &= " AND pV.start_dt between '" & fromDate & "' AND '" & toDate & "'"

        'Race is required field and therefore does not need to be checked for, as a result it has been omitted. 
        'Frequently "U" is entered, however as this is not listed in the required systems designations, these rows need to be deleted. 
        'Therefore this criterion has been removed from the select statement
        sql &= " AND p.sex is not null AND p.sex != ''"

        ' Sorting by patient and then start time keeps each patient's records together, in date
        ' order.
        sql = sql & " ORDER BY pV.patient_id, pV.start_dt ASC"

        With fgVaccinations
            Try
                ' Row 0 is the header and stays. After this, a Rows.Count of 1 means the query
                ' found nothing, and the export checks for exactly that.
                .Rows.RemoveRange(1, .Rows.Count - 1)

                Dim reader As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
                Dim rowResult As C1.Win.C1FlexGrid.Row
                While reader.Read()
                    ' Ordinal 2 is pV.start_dt in the select list. GetDateTime throws on a null
                    ' value, so every listed record needs a start date.
                    reportDate = reader.GetDateTime(2)
                    rowResult = .Rows.Add
                    ' Only the date part is shown in the first column; the time of day is dropped.
                    rowResult(0) = reportDate.Date.ToShortDateString()
                    rowResult(1) = reader.Item("first_name")
                    rowResult(2) = reader.Item("last_name")
                    rowResult(3) = reader.Item("short_description")
                    ' The key columns are addressed by name, so the grid must define columns
                    ' called patient_id, vaccination_id and administering_provider_id.
                    rowResult("patient_id") = reader.Item("patient_id")
                    rowResult("vaccination_id") = reader.Item("vaccination_id")
                    rowResult("administering_provider_id") = reader.Item("administering_provider_id")
                End While
                reader.Close()

                ' Word wrap together with AutoSizeRows lets long vaccine descriptions span several
                ' lines instead of being cut off.
                .Styles.Normal.WordWrap = True
                .AutoSizeRows()
            Finally

            End Try
        End With

    End Sub
    ''' <summary>
    ''' Re-runs the query with the pickers' current values; a date change alone does not refresh the
    ''' grid.
    ''' </summary>
    Private Sub pbUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbUpdate.Click
        PopulateReport()
    End Sub
    ''' <summary>
    ''' Keeps the range ordered: a from-date after the to-date pushes the to-date to one day later.
    ''' That assignment raises the other handler, which then finds from before to and does nothing,
    ''' so the pair never loops.
    ''' </summary>
    Private Sub dtpFromDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFromDate.ValueChanged
        If dtpFromDate.Value > dtpToDate.Value Then
            dtpToDate.Value = dtpFromDate.Value.AddDays(1)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the handler above: a to-date earlier than the from-date pulls the from-date back
    ''' to one day before it.
    ''' </summary>
    Private Sub dtpToDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpToDate.ValueChanged
        If dtpFromDate.Value > dtpToDate.Value Then
            dtpFromDate.Value = dtpToDate.Value.AddDays(-1)
        End If
    End Sub


    'take information from grids and write to file

    Private Sub pbExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbExport.Click

        'number of records to be exported
        Dim exportCount As Integer

        'status string
        Dim statusMessage As String

        Dim seg_count As Integer = 0

        messageDT = DateTime.Now
        ' Both Message251 and fgOBX live on the form across exports. Without this reset, a second
        ' export would append to the first message, and its placeholder numbers would no longer
        ' match fgOBX row positions.
        Message251 = ""
        fgOBX.Rows.Count = 0
        ' getVacPath returns the sentinel NO PATH when setup gives no usable folder, and the first
        ' branch below compares against exactly that text.
        Dim exportPath As String = getVacPath()

        Dim fileName As String
        Dim newImmunizationRec As String
        Dim rowResult As C1.Win.C1FlexGrid.Row
        Dim obxRow As C1.Win.C1FlexGrid.Row
        Dim counterRow As Integer
        Dim hl7Msg

        exportCount = 0
        ' The checks run in order and stop at the first one that fails. Nothing is queried or
        ' written unless the folder exists on disk and the grid holds at least one record.
        If exportPath = "NO PATH" Then
            MessageBox.Show("No export location specified in system settings")
        ElseIf Not System.IO.Directory.Exists(exportPath) Then
            MessageBox.Show("Specified export location does not exist")
        ElseIf Me.fgVaccinations.Rows.Count = 1 Then
            MessageBox.Show("No data to export.")
        Else
            ' Selects every non-Mistake vaccination of the patient on the grid's current row,
            ' without a date condition, together with the chosen facility, the office and the code
            ' tables. *= keeps all rows of the left table and =* all rows of the right, so a
            ' missing ethnicity, site, route, kin relationship, financial class, source, provider
            ' or refusal code leaves nulls instead of dropping the record. Employees and offices
            ' are inner-joined, and rows arrive in vaccination_id order.
            Dim vacSql As String = "SELECT pV.vaccination_id, p.first_name, p.last_name, pV.patient_id, pV.start_dt, " & _
                                            "pV.end_dt, vC.short_description, vC.cvx_code, pV.vaccination_lot, " & _
                                            "pV.injection_amount, pV.injection_units, pV.vaccine_manufacturer, " & _
                                            "pV.vaccine_manufacturer_id, f.facility_name, f.facility_code, f.facility_app, pV.injection_units_type, " & _
                                            "o.name, p.address_1, p.city, p.state, p.zip, " & _
                                            "p.date_of_birth, p.phone_1, e.ethnicity_id, e.description, " & _
                                            "p.race, p.sex, pV.order_control, pV.filler_order_number, " & _
                                            "pV.publicity_code, pV.immunization_registry_status, " & _
                                            "pV.administered_code, pV.substance_expiration_date, " & _
                                            "pV.substance_refusal_reason, pV.funding_eligibility_category, " & _
                                            "pV.vaccine_type, pV.statement_published_date, pV.statement_presentation_date, " & _
                                            "p.kin_first_name, p.kin_last_name, p.kin_relationship, " & _
                                            "p.kin_address, p.kin_city, p.kin_state, p.kin_zip_code, " & _
                                            "p.kin_area_code, p.kin_local_number, " & _
                                            "p.protect_info, pV.reminder_pref, bs.code_value bscv, " & _
                                            "bs.description bsd, " & _
                                            "rc.code_value rccv, rc.description rcd, rCode.description krc, " & _
                                            "p.kin_relationship pkr, rCode.code_value cvrc, " & _
                                            "pV.immunization_registry_status_effective_date, pV.publicity_code_effective_date, " & _
                                            "fc.description finCla, pV.completion_status, iis.description iisDescription, " & _
                                            "iis.code_value iisCodeVlue, vC.uncertain_formulation_cvx, pV.vaccination_id, pV.employee_id, " & _
                                            "pV.provider_id, emp.last_name empLastName, emp.first_name empFirstName, " & _
                                            "prov.last_name prLastName, prov.first_name prFirstName,  pV.administering_provider_id, pV.administering_pr_authority,  pV.ordering_pr_authority, entering_pr_authority, " & _
                                            "pV.assigning_authority, p.middle_initial, p.mother_maiden_name, p.mother_given_name, " & _
                                            "emp.middle_initial, " & _
                                            "fc.code_value fcCodeValue, " & _
                                            "pV.patient_authority_B, p.email_address, pV.historical_record, pV.refusal_codeset_id, " & _
                                            "rcs.description rcsDescription, rcs.code_value rcsCode_value, pV.disease_immunity " & _
                                            "FROM offices o, patient p, patient_vaccinations pV, vaccine_codes vC, external_entities f, ethnicity e," & _
                                            "body_site bs, route_code_set rc, relationship_codeset rCode, financial_class_codeset fc, " & _
                                            "immunization_information_source iis,  employees emp, providers prov, refusal_codeset_nip002 rcs " & _
                                            " WHERE pV.vaccine_id = vC.vaccine_id AND pV.patient_id = p.patient_id and completion_status != 'Mistake' " & _
                                            "AND f.facility_id = " & CInt(cmbFacility.SelectedValue) & " AND p.ethnicity_id *= e.ethnicity_id AND pV.office_id = o.office_id AND p.sex is not null AND p.sex != ''" & _
                                            "AND bs.body_site_id =* pV.injection_site_text " & _
                                            "AND rc.route_code_set_id =* pV.injection_route_text " & _
                                            "AND p.kin_relationship *= rCode.relationship_codeset_id " & _
                                            "AND pV.financial_class *= fc.financial_class_codeset_id " & _
                                            "AND pV.immunization_information_source_id *= iis.immunization_information_source_id " & _
                                            "AND p.patient_id = " & CInt(fgVaccinations(fgVaccinations.Row, "patient_id")) & " " & _
                                            "AND emp.employee_id = pV.employee_id " & _
                                            "AND prov.provider_id =* pV.provider_id " & _
                                            "AND pV.refusal_codeset_id *= rcs.refusal_codeset_nip002_id " & _
                                            "ORDER BY pV.vaccination_id ASC "
            Dim sqlstring = vacSql
            Dim reader As SqlClient.SqlDataReader
            reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, CType(sqlstring, String))

            ' msgList gets one ReportMessage each time the reader reaches a new patient id, and
            ' each message holds that patient's Vaccinations; the template loop below walks this
            ' list.
            Dim msgList As New System.Collections.ArrayList

            Dim pId As Integer
            ' Each row is one vaccination of the selected patient. seg_count counts the rows read
            ' so far and also serves as that row's placeholder number.
            While reader.Read()

                ' Header segments come only from the first row, so that record's historical_record
                ' and refusal values pick the PID, PD1 and NK1 shapes for the whole message. The
                ' message ID is the minute stamp followed by seg_count, which is always 0 here.
                ' PID's sex takes the first character of p.sex, which the query requires to be
                ' non-empty.
                If seg_count = 0 Then
                    'Utilize external entities as message recipient
                    'MSH
                    Message251 &= MakeMSH(sNullToEmpty(reader.Item("Name")), sNullToEmpty(reader.Item("facility_app")), sNullToEmpty(reader.Item("facility_name")), Format(messageDT, "yyyyMMddHHmm").ToString, Format(messageDT, "yyyyMMddHHmm").ToString & seg_count.ToString)

                    'PIDrow
                    Message251 &= MakePID(intNullToEmpty(reader.Item("patient_id")).ToString, _
                                          sNullToEmpty(reader.Item("assigning_authority")), _
                                          sNullToEmpty(reader.Item("facility_code")), _
                                          "ISO", sNullToEmpty(reader.Item("last_name")), _
                                          sNullToEmpty(reader.Item("first_name")), _
                                            Format(dtNullToEmpty(reader.Item("date_of_birth")), "yyyyMMdd"), _
                                          CStr(reader.Item("sex")).Chars(0), _
                                          getRaceCode(sNullToEmpty(reader.Item("race"))), sNullToEmpty(reader.Item("race")), "HL70005", _
                                          sNullToEmpty(reader.Item("address_1")), sNullToEmpty(reader.Item("city")), _
                                          sNullToEmpty(reader.Item("state")), sNullToEmpty(reader.Item("zip")), "L", "PRN", getPhoneNumSegs(sNullToEmpty(reader.Item("phone_1")), True).ToString, getPhoneNumSegs(sNullToEmpty(reader.Item("phone_1")), False).ToString, getEthnicCode(intNullToEmpty(reader.Item("ethnicity_id"))).ToString, getEthnicGroup(intNullToEmpty(reader.Item("ethnicity_id"))).ToString, "CDCREC", sNullToEmpty(reader.Item("middle_initial")), sNullToEmpty(reader.Item("mother_given_name")), sNullToEmpty(reader.Item("mother_maiden_name")), sNullToEmpty(reader.Item("patient_authority_b")), sNullToEmpty(reader.Item("email_address")), sNullToEmpty(reader.Item("historical_record")), sNullToEmpty(reader.Item("rcsDescription")))

                    ' PD1 receives reminder_pref as the protection indicator and both effective
                    ' dates as yyyyMMdd text; MakePD1 blanks any date that comes out as 00010101.
                    Message251 &= MakePD1(sNullToEmpty(reader.Item("reminder_pref")), _
                                          Format(dtNullToEmpty(reader.Item("immunization_registry_status_effective_date")), "yyyyMMdd").ToString, Format(dtNullToEmpty(reader.Item("publicity_code_effective_date")), "yyyyMMdd"), _
                                          sNullToEmpty(reader.Item("historical_record")), sNullToEmpty(reader.Item("immunization_registry_status")), sNullToEmpty(reader.Item("rcsDescription")))

                    ' The relationship code (cvrc) and description (krc) come from the
                    ' outer-joined relationship table, so a patient whose kin relationship has no
                    ' match still gets through to MakeNK1.
                    Message251 &= MakeNK1(sNullToEmpty(reader.Item("kin_first_name")), sNullToEmpty(reader.Item("kin_last_name")), sNullToEmpty(reader.Item("cvrc")), _
                                          sNullToEmpty(reader.Item("krc")), sNullToEmpty(reader.Item("kin_address")),
                                          sNullToEmpty(reader.Item("kin_city")), _
                                           sNullToEmpty(reader.Item("kin_state")), sNullToEmpty(reader.Item("kin_zip_code")), sNullToEmpty(reader.Item("kin_area_code")), sNullToEmpty(reader.Item("kin_local_number")), sNullToEmpty(reader.Item("historical_record")), sNullToEmpty(reader.Item("rcsDescription")))

                End If

                'ORCrow
                Message251 &= MakeORC(sNullToEmpty(reader.Item("order_control")), sNullToEmpty(reader.Item("filler_order_number")), _
                                      intNullToEmpty(reader.Item("employee_id")).ToString, sNullToEmpty(reader.Item("empLastName")), sNullToEmpty(reader.Item("empFirstName")), _
                                      intNullToEmpty(reader.Item("provider_id")).ToString, sNullToEmpty(reader.Item("prLastName")), sNullToEmpty(reader.Item("prFirstName")), sNullToEmpty(reader.Item("entering_pr_authority")), sNullToEmpty(reader.Item("ordering_pr_authority")), sNullToEmpty(reader.Item("middle_initial")), sNullToEmpty(reader.Item("historical_record")), sNullToEmpty(reader.Item("rcsDescription")), sNullToEmpty(reader.Item("disease_immunity")))

                ' Each RXA names the administering provider of its own record.
                Call GetAdministeringProvider(intNullToEmpty(reader.Item("administering_provider_id")))
                'RXArow
                Message251 &= MakeRXA(Format(dtNullToEmpty(reader.Item("start_dt")), "yyyyMMdd"), Format(dtNullToEmpty(reader.Item("end_dt")), "yyyyMMdd"), CStr(reader.Item("cvx_code")), _
                        sNullToEmpty(reader.Item("short_description")), sNullToEmpty(reader.Item("injection_amount")), sNullToEmpty(reader.Item("injection_units_type")), sNullToEmpty(reader.Item("injection_units")), _
                        "UCUM", sNullToEmpty(reader.Item("vaccination_lot")), sNullToEmpty(reader.Item("vaccine_manufacturer_id")), sNullToEmpty(reader.Item("vaccine_manufacturer")), intNullToEmpty(reader.Item("administering_provider_id")).ToString, _
                        administering_provider_last_name, administering_provider_first_name, administering_provider_initial, _
                        sNullToEmpty(reader.Item("completion_status")), _
                        sNullToEmpty(reader.Item("iisDescription")), sNullToEmpty(reader.Item("iisCodeVlue")), sNullToEmpty(reader.Item("administering_pr_authority")), _
                        sNullToEmpty(reader.Item("Name")), Format(dtNullToEmpty(reader.Item("substance_expiration_date")), "yyyyMMdd"), sNullToEmpty(reader.Item("historical_record")), sNullToEmpty(reader.Item("rcsDescription")), _
                        sNullToEmpty(reader.Item("rcsCode_value")), sNullToEmpty(reader.Item("disease_immunity")))
                'RXRrow
                Message251 &= MakeRXR(sNullToEmpty(reader.Item("rccv")), sNullToEmpty(reader.Item("rcd")), sNullToEmpty(reader.Item("bscv")), sNullToEmpty(reader.Item("bsd")), sNullToEmpty(reader.Item("historical_record")), sNullToEmpty(reader.Item("rcsDescription")))

                'make OBXrow
                obxRow = fgOBX.Rows.Add()
                ' The OBX inputs are parked in fgOBX, one grid row per reader row and in the same
                ' order, because MakeOBX cannot run yet: its CreatePublicationOBX call reads
                ' through gDBConnection1, which this reader still holds.
                obxRow("financial_class") = sNullToEmpty(reader.Item("finCla"))
                obxRow("start_date") = dtNullToEmpty(reader.Item("start_dt"))
                ' vaccination_id is converted without a null check, so it must be present; it
                ' later keys the publication_presented lookup for this record.
                obxRow("vaccination_id") = CType(reader.Item("vaccination_id"), Integer)
                ' Stored as text; a value of 0 becomes "0", which the OBX pass blanks before the
                ' value is used.
                obxRow("uncertain_formulation_cvx") = CType(intNullToEmpty(reader.Item("uncertain_formulation_cvx")), String)
                obxRow("code_value") = sNullToEmpty(reader.Item("fcCodeValue"))
                obxRow("disease_immunity") = sNullToEmpty(reader.Item("disease_immunity"))
                obxRow("refusal") = sNullToEmpty(reader.Item("rcsDescription"))


                ' Placeholder for this record's OBX text, numbered by seg_count. The closing
                ' semicolon keeps CounterX:1; from matching inside CounterX:10;.
                Message251 &= vbCrLf & "CounterX:" & seg_count.ToString & ";"
                ' pId starts at 0, so for any nonzero patient id the first row takes the Else
                ' branch and creates the ReportMessage. Later rows with the same patient_id add
                ' their Vaccination to the last message in msgList.
                If pId = CInt(reader.Item("patient_id")) Then
                    Dim tVaccine As New Vaccination(CStr(reader.Item("cvx_code")))
                    tVaccine.vaccination_id = CType(reader.Item("vaccination_id"), Integer)
                    tVaccine.startDT = dtNullToEmpty(reader.Item("start_dt"))
                    tVaccine.endDT = dtNullToEmpty(reader.Item("end_dt"))
                    tVaccine.vaccination = sNullToEmpty(reader.Item("short_description"))
                    tVaccine.vAmount = sNullToEmpty(reader.Item("injection_amount"))
                    tVaccine.vUnits = sNullToEmpty(reader.Item("injection_units"))
                    tVaccine.vUnitsID = sNullToEmpty(reader.Item("injection_units_type"))
                    tVaccine.vLot = sNullToEmpty(reader.Item("vaccination_lot"))
                    tVaccine.vManufacturer = sNullToEmpty(reader.Item("vaccine_manufacturer"))
                    tVaccine.vManufacturerID = sNullToEmpty(reader.Item("vaccine_manufacturer_id"))
                    ' The last entry of msgList is the message created for this patient, because
                    ' rows of one patient arrive together.
                    CType(msgList(msgList.Count - 1), ReportMessage).addVaccination(tVaccine)
                    'Else: record is new patient, create new object and add to msgList
                Else

                    Dim tMsg As ReportMessage
                    ' A new ReportMessage copies the patient, facility, kin and order fields from
                    ' this row only; later rows of the same patient contribute just their
                    ' Vaccination.
                    tMsg = New ReportMessage(intNullToEmpty(reader.Item("patient_id")))
                    pId = intNullToEmpty(reader.Item("patient_id"))

                    tMsg.receivingFacility = sNullToEmpty(reader.Item("facility_name"))
                    tMsg.receivingApp = sNullToEmpty(reader.Item("facility_app"))
                    tMsg.receivingFacilityCode = sNullToEmpty(reader.Item("facility_code"))
                    tMsg.uncertain_formulation_cvx = CType(intNullToEmpty(reader.Item("uncertain_formulation_cvx")), String)
                    tMsg.sendingFacilityName = sNullToEmpty(reader.Item("Name"))

                    tMsg.pID = intNullToEmpty(reader.Item("patient_id"))

                    tMsg.pFirstName = sNullToEmpty(reader.Item("first_name"))
                    tMsg.pLastName = sNullToEmpty(reader.Item("last_name"))
                    tMsg.pDOB = CStr(dtNullToEmpty(reader.Item("date_of_birth")))
                    ' The check guards Chars(0), which throws on an empty string.
                    If sNullToEmpty(reader.Item("sex")) <> "" Then
                        tMsg.pSex = CStr(reader.Item("sex")).Chars(0)
                    End If
                    tMsg.pRace = sNullToEmpty(reader.Item("race"))
                    tMsg.pRaceCode = getRaceCode(tMsg.pRace)
                    tMsg.pEthnicGroup = getEthnicGroup(intNullToEmpty(reader.Item("ethnicity_id")))
                    tMsg.pEthnicCode = getEthnicCode(intNullToEmpty(reader.Item("ethnicity_id")))
                    tMsg.pStreetAddress = sNullToEmpty(reader.Item("address_1"))
                    tMsg.pCity = sNullToEmpty(reader.Item("city"))
                    tMsg.pZip = sNullToEmpty(reader.Item("zip"))
                    tMsg.pState = sNullToEmpty(reader.Item("state"))
                    ' getPhoneNumSegs is called twice on the same phone_1 value, once for the area
                    ' code and once for the seven-digit local part.
                    tMsg.pAreaCode = getPhoneNumSegs(sNullToEmpty(reader.Item("phone_1")), True)
                    tMsg.pPhoneNumber = getPhoneNumSegs(sNullToEmpty(reader.Item("phone_1")), False)

                    Dim patDOB As Date
                    patDOB = dtNullToEmpty(reader.Item("date_of_birth"))

                    tMsg.protectionIndicator = sNullToEmpty(reader.Item("reminder_pref"))
                    tMsg.regStatusEffectiveDt = dtNullToEmpty(reader.Item("immunization_registry_status_effective_date"))
                    tMsg.pubCodeEffectiveDt = dtNullToEmpty(reader.Item("publicity_code_effective_date"))

                    ' The NK1 set ID is fixed at 1, since each message carries at most one
                    ' next-of-kin.
                    tMsg.setId = "1"

                    tMsg.kinFirstNm = sNullToEmpty(reader.Item("kin_first_name"))
                    tMsg.kinLastNm = sNullToEmpty(reader.Item("kin_last_name"))
                    tMsg.kin_address = sNullToEmpty(reader.Item("kin_address"))
                    tMsg.kin_city = sNullToEmpty(reader.Item("kin_city"))
                    tMsg.kin_state = sNullToEmpty(reader.Item("kin_state"))
                    tMsg.kin_zip_code = sNullToEmpty(reader.Item("kin_zip_code"))
                    tMsg.kin_local_number = sNullToEmpty(reader.Item("kin_local_number"))
                    tMsg.kin_area_code = sNullToEmpty(reader.Item("kin_area_code"))
                    tMsg.relationship_code = sNullToEmpty(reader.Item("cvrc"))
                    tMsg.relationship_desc = sNullToEmpty(reader.Item("krc"))

                    tMsg.orderControl = sNullToEmpty(reader.Item("order_control"))
                    tMsg.fillerOrderNumber = sNullToEmpty(reader.Item("filler_order_number"))
                    tMsg.drId = intNullToEmpty(reader.Item("employee_id"))
                    tMsg.drFirstName = sNullToEmpty(reader.Item("empFirstName"))
                    tMsg.drLastName = sNullToEmpty(reader.Item("empLastName"))
                    tMsg.provId = intNullToEmpty(reader.Item("provider_id"))
                    tMsg.ProviderFirstName = sNullToEmpty(reader.Item("prFirstName"))
                    tMsg.ProviderLastName = sNullToEmpty(reader.Item("prLastName"))
                    tMsg.financial_class = sNullToEmpty(reader.Item("finCla"))
                    tMsg.start_date = dtNullToEmpty(reader.Item("start_dt"))

                    Dim tVaccine As New Vaccination(CStr(reader.Item("cvx_code")))
                    tVaccine.startDT = dtNullToEmpty(reader.Item("start_dt"))
                    tVaccine.endDT = dtNullToEmpty(reader.Item("end_dt"))
                    tVaccine.vaccination = sNullToEmpty(reader.Item("short_description"))
                    tVaccine.vAmount = sNullToEmpty(reader.Item("injection_amount"))
                    tVaccine.vUnits = sNullToEmpty(reader.Item("injection_units"))
                    tVaccine.vUnitsID = sNullToEmpty(reader.Item("injection_units_type"))
                    tVaccine.vManufacturer = sNullToEmpty(reader.Item("vaccine_manufacturer"))
                    tVaccine.vManufacturerID = sNullToEmpty(reader.Item("vaccine_manufacturer_id"))
                    tVaccine.vLot = sNullToEmpty(reader.Item("vaccination_lot"))
                    tVaccine.vRouteCodeValue = sNullToEmpty(reader.Item("rccv"))
                    tVaccine.vRouteText = sNullToEmpty(reader.Item("rcd"))
                    tVaccine.vSiteCodeValue = sNullToEmpty(reader.Item("bscv"))
                    tVaccine.vSiteText = sNullToEmpty(reader.Item("bsd"))
                    tVaccine.completion_status = sNullToEmpty(reader.Item("completion_status"))
                    tVaccine.immunization_information_source = sNullToEmpty(reader.Item("iisDescription"))

                    ' The Vaccination is added before the message joins msgList, so whenever a
                    ' later row reaches the last list entry, it already holds at least one
                    ' vaccination.
                    tMsg.addVaccination(tVaccine)
                    msgList.Add(tMsg)

                End If

                ' Incremented after the placeholder is written, so placeholder n belongs to row n
                ' counted from 0, and to fgOBX row n.
                seg_count += 1
            End While
            ' The reader must be closed before the OBX pass and GetHistoricalInfo, both of which
            ' open new readers on gDBConnection1.
            reader.Close()

            Dim CounterX As Integer = 0

            ' Walks fgOBX in insertion order. CounterX follows row positions, so row n replaces
            ' placeholder n. When MakeOBX returns an empty string, the placeholder and its line
            ' break both disappear, leaving no blank line.
            For Each obxRow In fgOBX.Rows
                ' A zero uncertain formulation is blanked. Val of an empty string is 0, so
                ' CreatePublicationOBX still receives 0.
                If obxRow("uncertain_formulation_cvx") = "0" Then
                    obxRow("uncertain_formulation_cvx") = ""
                End If
                ' Each MakeOBX call with a financial class runs a publication query, so this pass
                ' makes one database round trip per such record.
                Message251 = Replace(Message251, vbCrLf & "CounterX:" & CounterX.ToString & ";", MakeOBX(obxRow("financial_class").ToString, Format(obxRow("start_date"), "yyyyMMdd"), obxRow("uncertain_formulation_cvx").ToString, obxRow("vaccination_id"), obxRow("code_value").ToString, obxRow("refusal"), obxRow("disease_immunity")))
                CounterX += 1
            Next

            ' Historical ORC and RXA pairs are appended after all other segments, behind a line
            ' break; with no historical records only the break is added.
            Message251 &= vbCrLf & GetHistoricalInfo()

            ' exportPath is joined by plain concatenation, so the leading backslash supplies the
            ' separator. "H" is the 24-hour hour without padding, and the patient id follows the
            ' seconds directly: 15:07:09 for patient 42 ends in "-15070942.hl7". Two exports for the
            ' same patient within one second get the same name, and File.Create replaces the
            ' earlier file.
            fileName = "\vac" & Format(messageDT, "MMddyyyy-Hmmss") & fgVaccinations(fgVaccinations.Row, "patient_id").ToString & ".hl7"
            Dim exportFullPath As String = exportPath & fileName
            ' File.Create opens the stream that the StreamWriter wraps. Closing the writer at the
            ' end also flushes and closes this FileStream.
            Dim fs As System.IO.FileStream = System.IO.File.Create(exportFullPath)
            Dim fs_template As New StreamReader(templateName)
            Dim sw As New StreamWriter(fs)

            ' Templates are taken by line position, so the file must keep this order: MSH, PID,
            ' PD1, NK1, ORC, RXA, RXR, OBX. ReadLine returns Nothing past the end, so a shorter
            ' file leaves the later templates Nothing.
            Dim MSHtemplate As String = fs_template.ReadLine
            Dim PIDtemplate As String = fs_template.ReadLine
            Dim PD1template As String = fs_template.ReadLine
            Dim NK1template As String = fs_template.ReadLine
            Dim ORCtemplate As String = fs_template.ReadLine
            Dim RXAtemplate As String = fs_template.ReadLine
            Dim RXRtemplate As String = fs_template.ReadLine
            Dim OBXtemplate As String = fs_template.ReadLine
            fs_template.Close()
            ' idCount numbers the template messages within one export and supplies the suffix of
            ' their message IDs.
            Dim idCount As Integer = 0

            'loop through message list to create report
            For Each report As ReportMessage In msgList
                Dim MSHrow, PIDrow, PD1row, NK1row, ORCrow As String

                ' The counter wraps before it is used, so the suffix runs from 0 through 998 and
                ' then starts again at 0.
                If idCount = 999 Then idCount = 0
                'MSH
                MSHrow = MSHtemplate
                PIDrow = PIDtemplate
                PD1row = PD1template
                NK1row = NK1template
                ORCrow = ORCtemplate

                ' String.Replace replaces every occurrence of a tag. A tag that is absent from the
                ' template changes nothing, and its value is simply left out.
                MSHrow = MSHrow.Replace("<messageDT>", Format(messageDT, "yyyyMMddHHmm"))
                ' The template message ID is a fixed prefix, the minute stamp and idCount, so
                ' messages of one export differ only by that counter.
                MSHrow = MSHrow.Replace("<messageID>", "NIST-" & Format(messageDT, "yyyyMMddHHmm").ToString & idCount.ToString)
                MSHrow = MSHrow.Replace("<sendingFacility>", report.sendingFacilityName)
                MSHrow = MSHrow.Replace("<receivingApp>", report.receivingApp)
                MSHrow = MSHrow.Replace("<receivingFacility>", report.receivingFacility)
                idCount += 1

                'PID
                PIDrow = PIDrow.Replace("<assigningAuthority>", report.receivingFacility)
                PIDrow = PIDrow.Replace("<assigningAuthorityID>", report.receivingFacilityCode)
                PIDrow = PIDrow.Replace("<assigningAuthorityNumType>", "ISO")
                ' pID is an Integer and is converted implicitly to decimal digits for the
                ' replacement.
                PIDrow = PIDrow.Replace("<patientID>", report.pID)
                PIDrow = PIDrow.Replace("<patientLastName>", report.pLastName)
                PIDrow = PIDrow.Replace("<patientFirstName>", report.pFirstName)
                PIDrow = PIDrow.Replace("<patientDOB>", Format(report.pDOB, "yyyyMMdd"))
                PIDrow = PIDrow.Replace("<patientSex>", report.pSex)
                ' Every tag ends with >, so <race> does not match inside <raceID>, and the order
                ' of these replacements does not matter.
                PIDrow = PIDrow.Replace("<race>", report.pRace)
                PIDrow = PIDrow.Replace("<raceID>", getRaceCode(report.pRace))
                PIDrow = PIDrow.Replace("<race>", report.pRace)
                PIDrow = PIDrow.Replace("<raceIDType>", report.pRaceSystem)
                PIDrow = PIDrow.Replace("<address>", report.pStreetAddress)
                PIDrow = PIDrow.Replace("<city>", report.pCity)
                PIDrow = PIDrow.Replace("<state>", report.pState)
                PIDrow = PIDrow.Replace("<zip>", report.pZip)
                PIDrow = PIDrow.Replace("<addressType>", report.pAddressType)
                PIDrow = PIDrow.Replace("<areaCode>", report.pAreaCode)
                PIDrow = PIDrow.Replace("<phoneNumber>", report.pPhoneNumber)
                PIDrow = PIDrow.Replace("<phoneCode>", "PRN")
                PIDrow = PIDrow.Replace("<ethnicID>", report.pEthnicCode)
                PIDrow = PIDrow.Replace("<ethnicGroup>", report.pEthnicGroup)
                PIDrow = PIDrow.Replace("<ethnicIDType>", report.pEthnicSystem)

                'PD1
                PD1row = PD1row.Replace("<protectionIndicator>", report.protectionIndicator)
                ' Dates that were never set format as 00010101 here; the template step writes them
                ' as they are, unlike MakePD1, which blanks them.
                PD1row = PD1row.Replace("<regStatusEffectiveDt>", Format(report.regStatusEffectiveDt, "yyyyMMdd"))
                PD1row = PD1row.Replace("<pubCodeEffectiveDt>", Format(report.pubCodeEffectiveDt, "yyyyMMdd"))



                'NK1
                NK1row = NK1row.Replace("<firstName>", report.kinFirstNm)
                NK1row = NK1row.Replace("<lastName>", report.kinLastNm)
                NK1row = NK1row.Replace("<relationship_code>", report.relationship_code)
                NK1row = NK1row.Replace("<relationship_desc>", report.relationship_desc)
                NK1row = NK1row.Replace("<address>", report.kin_address)
                NK1row = NK1row.Replace("<city>", report.kin_city)
                NK1row = NK1row.Replace("<state>", report.kin_state)
                NK1row = NK1row.Replace("<zipCode>", report.kin_zip_code)
                NK1row = NK1row.Replace("<area_code>", report.kin_area_code)
                NK1row = NK1row.Replace("<local_number>", report.kin_local_number)

                'ORC
                ORCrow = ORCrow.Replace("<orderControl>", report.orderControl)
                ORCrow = ORCrow.Replace("<fillerOrderNumber>", report.fillerOrderNumber)
                ' drId and provId are integers converted to text, so a missing id comes out as 0.
                ORCrow = ORCrow.Replace("<drID>", report.drId)
                ORCrow = ORCrow.Replace("<drLast>", report.drLastName)
                ORCrow = ORCrow.Replace("<drFirst>", report.drFirstName)
                ORCrow = ORCrow.Replace("<prID>", report.provId)
                ORCrow = ORCrow.Replace("<prLast>", report.ProviderLastName)
                ORCrow = ORCrow.Replace("<prFirst>", report.ProviderFirstName)


                ' rxaCount gives each RXA in this message a sequence number through the <segCount>
                ' tag, starting at 1.
                Dim rxaCount As Integer = 1
                'RXA
                Dim td() As String = {"", MSHrow, vbCrLf, PIDrow, vbCrLf, PD1row, vbCrLf, NK1row, vbCrLf, ORCrow}
                ' The first element is an empty string, so the joined text starts directly with
                ' MSHrow, and every later segment is preceded by a line break.
                Dim tmpResultRow As String = String.Join("", td)
                ' Each Vaccination adds an RXA row and then an RXR row, in list order; with n
                ' vaccinations, segCount runs from 1 to n.
                For Each vac As Vaccination In report.VaccinationList
                    Dim RXArow, RXRrow As String
                    RXArow = RXAtemplate
                    RXRrow = RXRtemplate
                    ' Times here use yyyyMMddHHmm, while the Make* path formats the start and end
                    ' dates as yyyyMMdd.
                    RXArow = RXArow.Replace("<startDT>", Format(vac.startDT, "yyyyMMddHHmm"))
                    RXArow = RXArow.Replace("<endDT>", Format(vac.endDT, "yyyyMMddHHmm"))
                    RXArow = RXArow.Replace("<cvxCode>", vac.cvxCode.ToString)
                    RXArow = RXArow.Replace("<vaccination>", vac.vaccination)
                    RXArow = RXArow.Replace("<vaccination>", vac.vaccination)
                    RXArow = RXArow.Replace("<amount>", vac.vAmount)
                    RXArow = RXArow.Replace("<unitsID>", vac.vUnitsID)
                    RXArow = RXArow.Replace("<units>", vac.vUnits)
                    RXArow = RXArow.Replace("<unitsIDType>", vac.vUnitsSystem)
                    RXArow = RXArow.Replace("<lot>", vac.vLot)
                    RXArow = RXArow.Replace("<manufacturer>", vac.vManufacturer)
                    RXArow = RXArow.Replace("<manufacturerID>", vac.vManufacturerID)
                    RXArow = RXArow.Replace("<segCount>", rxaCount.ToString)
                    tmpResultRow &= vbCrLf & RXArow

                    RXRrow = RXRrow.Replace("<identifier1>", vac.vRouteCodeValue)
                    RXRrow = RXRrow.Replace("<route>", vac.vRouteText)
                    RXRrow = RXRrow.Replace("<identifier2>", vac.vSiteCodeValue)
                    RXRrow = RXRrow.Replace("<administrationSite>", vac.vSiteText)
                    tmpResultRow &= vbCrLf & RXRrow
                    rxaCount += 1
                Next

                statusMessage &= tmpResultRow & vbCrLf

                ' The result box shows Message251, the same text written to the file below; each
                ' pass assigns the same value again.
                Me.rtResult.Text = Message251

            Next

            ' Only Message251 goes to disk. StreamWriter writes UTF-8, and Close flushes the text
            ' and releases the file.
            sw.Write(Message251)
            sw.Close()

            ' VALUES has no column list, so these five values must match the table's column order:
            ' new key, message time, file name with its leading backslash, and the two picker
            ' values. The to-date is logged as picked, not as the day-after bound that
            ' PopulateReport uses.
            Dim reportSql() As String = {"INSERT INTO vaccination_reports VALUES (", _
                                         GetKey("vaccination_reports", "report_id").ToString, _
                                          ", '", CStr(messageDT), _
                                          "', '", fileName, _
                                          "', '", dtpFromDate.Value.ToString, _
                                          "', '", dtpToDate.Value.ToString, "')"}

            Dim vaccinationReportInsertSQL = String.Join("", reportSql)

            ' The log row is inserted only after the file has been written and closed, so a
            ' failure before this point leaves a file without a log row.
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, CType(vaccinationReportInsertSQL, String))

            RaiseEvent updateReports()

            MessageBox.Show("Report created successfully.")

        End If
    End Sub

    ''' <summary>
    ''' provider_id is expected to be unique; if several rows come back, the last one read wins. With
    ''' no row the names are empty. It runs while the export's reader holds gDBConnection1 open.
    ''' </summary>
    Private Sub GetAdministeringProvider(ByVal providerId As Integer)
        Dim sql As String = "SELECT first_name, last_name, initial FROM providers WHERE provider_id = " & providerId.ToString
        Dim reader As SqlClient.SqlDataReader
        ' The names are cleared first, so id 0 or an unknown provider yields empty names rather
        ' than those of the previous record.
        administering_provider_first_name = ""
        administering_provider_last_name = ""
        administering_provider_initial = ""
        ' This lookup uses gDBConnection2, so it can read while the export's reader is still open
        ' on the other connection.
        reader = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
        While reader.Read()
            administering_provider_first_name = sNullToEmpty(reader.Item("first_name"))
            administering_provider_last_name = sNullToEmpty(reader.Item("last_name"))
            administering_provider_initial = sNullToEmpty(reader.Item("initial"))
        End While
        reader.Close()
    End Sub
    'find and organize all information from vaccine_group_name
    Private Function CreatePublicationOBX(ByVal vaccination_id As Integer, ByVal uncertain_formulation_cvx As Integer) As String
        Dim obxRows, add_value, start_value As Integer
        Dim vacPublicationSql As String
        Dim vacReader As SqlClient.SqlDataReader

        CreatePublicationOBX = ""
        ' Set IDs start at 2 because MakeOBX writes the funding eligibility OBX as set ID 1 ahead
        ' of this text. start_value is the observation sub-ID that groups each vaccine-type OBX
        ' with its two statement-date rows.
        obxRows = 2
        start_value = 2
        'publication_presented table is only updated by active x, there are no entries from chirowrite (that maybe why its in cap format)
        add_value = 0 'start of OBX rows
        ' Returns one row per statement presented for this vaccination, joined to the vaccine
        ' group and the vaccine code that match uncertain_formulation_cvx.
        vacPublicationSql = "SELECT visb.edition_date, ppr.date_presented, vgn.description, ppr.vaccine_group_name, " & _
                            "ppr.uncertain_formulation_cvx, vc.short_description " & _
                            "FROM VISBarcodes visb, publication_presented ppr, vaccine_group_name vgn, vaccine_codes vc " & _
                            "WHERE ppr.vis_barcodes_id = visb.vis_barcodes_id " & _
                            "AND ppr.vaccination_id = " & vaccination_id.ToString & _
                            " AND vgn.uncertain_formulation_cvx = " & uncertain_formulation_cvx.ToString & _
                            " AND vc.cvx_code = " & uncertain_formulation_cvx.ToString & " "
        vacReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, vacPublicationSql)
        While vacReader.Read()
            ' Every row produces a vaccine-type OBX with set ID obxRows and sub-ID start_value,
            ' whether or not an edition date exists.
            CreatePublicationOBX &= vbCrLf & "OBX|" & obxRows.ToString & "|CE|30956-7^vaccine type^LN^^^|" & start_value.ToString & "|" & intNullToEmpty(vacReader("uncertain_formulation_cvx")).ToString & "^" & sNullToEmpty(vacReader("vaccine_group_name")) & "^CVX||||||F|"
            ' The literal is the default Date value and stands for no edition date; only with a
            ' real date are the published and presented rows added.
            If dtNullToEmpty(vacReader("edition_date")) <> #1/1/0001 12:00:00 AM# Then
                CreatePublicationOBX &= vbCrLf & "OBX|" & (obxRows + 1).ToString & "|TS|29768-9^Date vaccine information statement published^LN^^^|" & start_value.ToString & "|" & Format(dtNullToEmpty(vacReader("edition_date")), "yyyyMMdd") & "||||||F|"
                CreatePublicationOBX &= vbCrLf & "OBX|" & (obxRows + 2).ToString & "|TS|29769-7^Date vaccine information statement presented^LN^^^|" & start_value.ToString & "|" & Format(dtNullToEmpty(vacReader("date_presented")), "yyyyMMdd") & "||||||F|"
                ' Trace with two dated rows: the first writes set IDs 2, 3 and 4 with sub-ID 2,
                ' and then obxRows is 5 and the sub-ID is 3. The second writes 5, 6 and 7 with
                ' sub-ID 3. An undated row advances obxRows by 1 and keeps the sub-ID.
                add_value = 3
                start_value = start_value + 1
            Else
                add_value = 1
            End If
            obxRows += add_value
        End While
        vacReader.Close()
    End Function


#End Region

    'take phone number, ignore formatting characters and convert to int
    'return area code and return phone number
    Public Function getPhoneNumSegs(ByVal phoneNumber As String, ByVal areaCode As Boolean) As String
        ' Strips -, ., (, ), spaces and + before splitting. With 10 or more characters, the first
        ' three are the area code and the next seven the number, so "(555) 123-4567" gives 555 and
        ' 1234567. A leading 1 stays, so "+1 555 123 4567" gives 155 and 5123456, and any
        ' characters past ten are dropped.
        Dim area(3) As Char
        Dim phone(7) As Char

        'remove all formatting
        phoneNumber = phoneNumber.Replace("-", "")
        phoneNumber = phoneNumber.Replace(".", "")
        phoneNumber = phoneNumber.Replace("(", "")
        phoneNumber = phoneNumber.Replace(")", "")
        phoneNumber = phoneNumber.Replace(" ", "")
        phoneNumber = phoneNumber.Replace("+", "")

        phoneNumber = phoneNumber.Replace(" ", "")

        If phoneNumber.Length > 9 Then
            area = phoneNumber.Substring(0, 3)
            phone = phoneNumber.Substring(3, 7)
            If areaCode Then
                Return area
            Else
                Return phone
            End If
        ElseIf phoneNumber.Length < 8 Then
            ' Fewer than 8 characters cannot fill the local part, so both parts come back as zero
            ' strings.
            If areaCode Then
                Return "000"
            Else
                Return "0000000"
            End If
        Else
            If areaCode Then
                Return "000"
            Else
                ' With 8 or 9 characters there is no area code; the first seven are kept and the
                ' rest is ignored, so 12345678 gives 1234567.
                Return phoneNumber.Substring(0, 7)
            End If
        End If

    End Function


    'take ethnicityID and return a text string to represent
    Public Function getEthnicGroup(ByVal ethnicityID As Integer) As String
        'only two ethnicity IDs are currently recognized, perhaps at a later date others will be added to the system
        If ethnicityID = 2 Then
            ' Only id 2 maps to this text; every other id, including 0, yields the other group.
            Return ("Hispanic or Latino")
        Else
            Return ("Not Hispanic or Latino")
        End If
    End Function


    ''' <summary>
    ''' Returns the immunization_path of the first MU_setup row, or the sentinel NO PATH when there
    ''' are no rows or that first path is empty. Later rows are never examined.
    ''' </summary>
    Public Function getVacPath() As String
        Dim sql As String
        Dim reader As SqlClient.SqlDataReader

        sql = "SELECT immunization_path FROM MU_setup"

        ' execute the sql
        reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

        While reader.Read()

            If sNullToEmpty(reader.Item("immunization_path")) <> "" Then
                Dim vacPath As String = sNullToEmpty(reader.Item("immunization_path"))
                reader.Close()
                Return vacPath
            End If

            ' Reaching this line means the first row's path was empty; the function returns here
            ' instead of checking further rows.
            reader.Close()
            Return "NO PATH"
        End While

        reader.Close()
        Return "NO PATH"

    End Function

    'This function is generating the ORDER data that accompanies a "historical Record" type vaccine. 
    Private Function GetHistoricalInfo() As String
        Dim reader As SqlClient.SqlDataReader
        Dim orcRow, rxaRow, ErrorMessage As String

        ' Lists the patient's historical records, joined to their provider and to the vaccine
        ' group through the vaccine code's uncertain_formulation_cvx, so a record without a
        ' matching provider or group is left out.
        Dim sql As String = "SELECT vgn.uncertain_formulation_cvx, vgn.description, prov.first_name , prov.last_name, pv.start_dt FROM vaccine_group_name vgn, providers prov, patient_vaccinations pv, vaccine_codes vc WHERE patient_id = " & CInt(fgVaccinations(fgVaccinations.Row, "patient_id")).ToString & " AND historical_record = 'Y'AND prov.provider_id = pv.provider_id AND vc.uncertain_formulation_cvx = vgn.uncertain_formulation_cvx AND vc.vaccine_id = pv.vaccine_id "
        reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

        While reader.Read()

            ' The pairs read so far stay in front of this record's ORC.
            orcRow = orcRow & rxaRow & "ORC|RE||IZ-783276^NDA" & vbCrLf

            ' The RXA carries the group code as a plain integer, without the one-digit padding
            ' that MakeRXA applies, together with a fixed amount of 999 and a historical source
            ' code. For two records, the result reads ORC, RXA1, ORC, RXA2 in read order.
            rxaRow = "RXA|" & 0 & "|" & 1 & "|" & Format(dtNullToEmpty(reader.Item("start_dt")), "yyyyMMdd").ToString & "||" & intNullToEmpty(reader.Item("uncertain_formulation_cvx")).ToString & "^" & sNullToEmpty(reader.Item("description")) & "^CVX|999|||01^Historical information - source unspecified^NIP001" & vbCrLf
        End While
        ' With no rows both strings are still Nothing, and & treats Nothing as empty, so the
        ' function returns an empty string.
        GetHistoricalInfo = orcRow & rxaRow
        reader.Close()

    End Function

    ''' <summary>
    ''' Builds one RXA segment in one of four shapes, chosen by historical_record, disease_immunity
    ''' and refusal_reason. The text begins with a line break so it can be appended straight to the
    ''' message.
    ''' </summary>
    Private Function MakeRXA(ByVal startDT As String, ByVal endDT As String, ByVal cvxCode As String, _
                             ByVal vaccination As String, ByVal amount As String, ByVal unitsID As String, _
                             ByVal units As String, ByVal unitsIDType As String, _
                             ByVal lot As String, ByVal manufacturerID As String, ByVal manufacturer As String, ByVal admPr_id As String, _
                             ByVal admPr_last_name As String, ByVal admPr_first_name As String, ByVal admPr_in As String, _
                             ByVal completion_status As String, ByVal newImmunizationRec As String, ByVal code_value As String, _
                             ByVal administering_pr_authority As String, ByVal office As String, ByVal expDate As String, _
                             ByVal historical_record As String, ByVal refusal_reason As String, ByVal rcsCode_value As String, _
                             ByVal disease_immunity As String) As String
        ' An id of 0 means no administering provider, so that field is left empty.
        If admPr_id = "0" Then
            admPr_id = ""
        End If
        ' A Date left at its default formats as 00010101, so such start and end dates are written
        ' as empty fields.
        If startDT = "00010101" Then
            startDT = ""
        End If
        If endDT = "00010101" Then
            endDT = ""
        End If
        Dim RXArow As String = ""

        ' Only Completed is mapped to CP; any other completion status is written as stored.
        If completion_status = "Completed" Then
            completion_status = "CP"
        End If
        Dim l As Long

        l = Len(cvxCode)

        ' One-digit codes get a leading zero, so 8 becomes 08; longer codes pass through
        ' unchanged.
        If l = 1 Then
            cvxCode = "0" & cvxCode
        End If
        ' Historical records carry no provider, lot or manufacturer. Their administration-notes
        ' field takes code_value and newImmunizationRec, which the export fills with the
        ' information source code and description.
        If historical_record = "Y" Then
            If disease_immunity = "" Then
                RXArow = vbCrLf & "RXA|" & 0 & "|" & 1 & "|" & startDT & "|" & endDT & "|" & cvxCode & "^" & vaccination & "^CVX|" & amount & "|" & unitsID & "^" & units & "^" & unitsIDType & "||" & code_value & "^" & newImmunizationRec & "^NIP001|"

            Else
                ' With disease immunity, the record becomes a fixed no-vaccine-administered RXA,
                ' and only the start date comes from the record.
                RXArow = vbCrLf & "RXA|" & 0 & "|" & 1 & "|" & startDT & "||998^No vaccine administered^CVX|999||||||||||||||NA"
            End If
        Else
            ' Outside historical records, code 88 is written as 140.
            If cvxCode = "88" Then
                cvxCode = "140"
            End If
            If refusal_reason = "" Then
                ' The full shape adds administering provider with authority, office, lot,
                ' expiration and manufacturer, and ends with the completion status and action code
                ' A.
                RXArow = vbCrLf & "RXA|" & 0 & "|" & 1 & "|" & startDT & "|" & endDT & "|" & cvxCode & "^" & vaccination & "^CVX|" & amount & "|" & unitsID & "^" & units & "^" & unitsIDType & "||" & code_value & "^" & newImmunizationRec & "^NIP001|" & admPr_id & "^" & admPr_last_name & "^" & admPr_first_name & "^" & admPr_in & "^^^^^" & administering_pr_authority & "|^^^" & office & "||||" & lot & "|" & expDate & "|" & manufacturerID & "^" & manufacturer & "^MVX|||" & completion_status & "|A|"
            Else
                ' A refusal keeps date, code and amount, then writes the refusal code and reason
                ' from NIP002 with completion status RE.
                RXArow = vbCrLf & "RXA|" & 0 & "|" & 1 & "|" & startDT & "|" & endDT & "|" & cvxCode & "^" & vaccination & "^CVX|" & amount & "||||||||||||" & rcsCode_value & "^" & refusal_reason & "^NIP002||RE"

            End If
        End If
        Return RXArow
    End Function

    ''' <summary>
    ''' RXR is produced only for a record that is neither historical nor refused; otherwise the
    ''' empty string leaves no segment and no blank line.
    ''' </summary>
    Private Function MakeRXR(ByVal identifier1 As String, ByVal route As String, ByVal identifier2 As String, ByVal administrationSite As String, ByVal historical_record As String, ByVal refusal As String) As String
        Dim RXRrow As String = ""
        'Historial records should not have any data in the RXR row
        If historical_record = "Y" Then
            RXRrow = ""
        Else
            If refusal = "" Then
                ' The route pairs identifier1 with table HL70162, and the site pairs identifier2
                ' with HL70163.
                RXRrow = vbCrLf & "RXR|" & identifier1 & "^" & route & "^HL70162|" & identifier2 & "^" & administrationSite & "^HL70163"
            Else
                RXRrow = ""
            End If
        End If
        Return RXRrow
    End Function

    ''' <summary>
    ''' Returns the OBX text for one record, beginning with a line break. The result is empty for a
    ''' refusal, or when the record has neither a financial class nor disease immunity.
    ''' </summary>
    Private Function MakeOBX(ByVal financial_class As String, ByVal startDT As String, ByVal uncertain_formulation_cvx As String, ByVal vaccination_id As Integer, ByVal code_value As String, ByVal refusal As String, ByVal disease_immunity As String) As String
        Dim OBXrow As String = ""
        If financial_class = "" And disease_immunity = "" Then
            OBXrow = ""
        Else
            If refusal = "" Then
                If disease_immunity = "" Then
                    ' Funding eligibility is written as set ID 1 and sub-ID 1 with the record's
                    ' start date, followed by the statement rows from CreatePublicationOBX, which
                    ' number from 2.
                    OBXrow = vbCrLf & "OBX|1|" & "CE|64994-7^vaccine funding program eligibility category^LN|1|" & code_value & "^" & financial_class & "^HL70064||||||F|||" & startDT & "|||VXC40^Eligibility captured at the immunization level^CDCPHINVS" & CreatePublicationOBX(vaccination_id, Val(uncertain_formulation_cvx))
                Else
                    ' Disease immunity takes precedence over financial class and writes one fixed
                    ' OBX without any statement rows.
                    OBXrow = vbCrLf & "OBX|1|CE|59784-9^Disease with presumed immunity^LN|1|38907003^Varicella infection^SCT||||||F"
                End If
            Else
                OBXrow = ""
            End If
        End If
        Return OBXrow
    End Function
    ''' <summary>
    ''' Builds the ORC segment. In the full shape the employee lands in ORC-10 with
    ''' entering_pr_authority, and the provider in ORC-12 with ordering_pr_authority.
    ''' </summary>
    Private Function MakeORC(ByVal orderControl As String, ByVal fillerOrderNumber As String, ByVal drID As String, ByVal drLast As String, ByVal drFirst As String, ByVal prID As String, ByVal prLast As String, ByVal prFirst As String, ByVal entering_pr_authority As String, ByVal ordering_pr_authority As String, ByVal middle_name As String, ByVal historical_record As String, ByVal refusal As String, ByVal disease_immunity As String) As String
        Dim ORCrow As String = ""
        'Historial records only have 5 segments in ORC, the rest do not apply.
        If historical_record = "Y" Then
            ' Historical and refused records both get the short form, which holds only order
            ' control and the filler order number.
            ORCrow = vbCrLf & "ORC|" & orderControl & "||" & fillerOrderNumber & "|"
        Else
            If refusal = "" Then
                ORCrow = vbCrLf & "ORC|" & orderControl & "||" & fillerOrderNumber & "|||||||" & drID & "^" & drLast & "^" & drFirst & "^" & middle_name & "^^^^^" & entering_pr_authority & "||" & prID & "^" & prLast & "^" & prFirst & "^^^^^^" & ordering_pr_authority & "^L"
            Else
                ORCrow = vbCrLf & "ORC|" & orderControl & "||" & fillerOrderNumber & "|"
            End If
        End If
        Return ORCrow
    End Function

    ''' <summary>
    ''' NK1 is written only for a record that is neither historical nor refused and has at least a
    ''' first or last kin name; otherwise the result is empty.
    ''' </summary>
    Private Function MakeNK1(ByVal firstName As String, ByVal lastName As String, ByVal relationship_code As String, ByVal relationship_desc As String, ByVal address As String, ByVal city As String, ByVal state As String, ByVal zipCode As String, ByVal area_code As String, ByVal local_number As String, ByVal historical_record As String, ByVal refusal As String) As String
        Dim NK1row As String = ""
        'Historial records do not have any data in the NK1 segment
        If historical_record = "Y" Then
            NK1row = ""
        Else
            If refusal = "" Then
                If Not firstName = "" Or Not lastName = "" Then
                    ' The kin address country is fixed to USA, and the phone is typed PRN PH, with
                    ' area code and local number in separate components.
                    NK1row = vbCrLf & "NK1|1|" & lastName & "^" & firstName & "^^^^^L|" & relationship_code & "^" & relationship_desc & "^HL70063|" & address & "^^" & city & "^" & state & "^" & zipCode & "^USA^L|^PRN^PH^^^" & area_code & "^" & local_number & "|"
                End If
            Else
                NK1row = ""
            End If
        End If
        Return NK1row
    End Function

    'On the PD1 row on non-historical data is vital and without it the entire message will error out. 
    Private Function MakePD1(ByVal protectionIndicator As String, ByVal regStatusEffectiveDt As String, ByVal pubCodeEffectiveDt As String, ByVal historical_record As String, ByVal immunization_registry_status As String, ByVal refusal As String) As String
        ' Registry status Active maps to A and any other value, including empty, maps to N; dates
        ' equal to 00010101 are blanked.
        Dim PD1row As String = ""
        If regStatusEffectiveDt = "00010101" Then
            regStatusEffectiveDt = ""
        End If
        If pubCodeEffectiveDt = "00010101" Then
            pubCodeEffectiveDt = ""
        End If
        If immunization_registry_status = "Active" Then
            immunization_registry_status = "A"
        Else
            immunization_registry_status = "N"
        End If
        'Historical records include less data on the PD1 segment
        If historical_record = "Y" Then
            ' The historical form keeps only the registry status and its effective date.
            PD1row = vbCrLf & "PD1||||||||||||" & immunization_registry_status & "|" & regStatusEffectiveDt & "||"
        Else
            If refusal = "" Then
                ' The full form adds the protection indicator under code 02 of table HL70215, plus
                ' the publicity code effective date.
                PD1row = vbCrLf & "PD1|||||||||||02^" & protectionIndicator & "^HL70215|||||" & immunization_registry_status & "|" & regStatusEffectiveDt & "|" & pubCodeEffectiveDt & "|"
            Else
                PD1row = ""
            End If
        End If
        Return PD1row
    End Function

    ''' <summary>
    ''' Builds the PID segment in three shapes: historical, non-historical with one identifier, and
    ''' non-historical with a second identifier from patient_authority_b.
    ''' </summary>
    Private Function MakePID(ByVal patientID As String, _
                             ByVal assigningAuthority As String, ByVal assigningAuthorityID As String, _
                             ByVal assigningAuthorityNumType As String, ByVal patientLastName As String, ByVal patientFirstName As String, _
                             ByVal patientDOB As String, ByVal patientSex As String, ByVal raceID As String, ByVal race As String, ByVal raceIDType As String, ByVal address As String, ByVal city As String, _
                             ByVal state As String, ByVal zip As String, ByVal addressType As String, ByVal phoneCode As String, ByVal areaCode As String, ByVal phoneNumber As String, ByVal ethnicID As String, _
                             ByVal ethnicGroup As String, ByVal ethnicIDType As String, ByVal middle_name As String, ByVal mother_first_name As String, ByVal mother_last_name As String, ByVal patient_authority_b As String, ByVal e_mail As String, ByVal historical_record As String, ByVal refusal As String) As String
        Dim PIDrow As String = ""
        Dim eMailSql As String = ""
        Dim backslash As String = ""
        If historical_record = "Y" Then
            PIDrow = vbCrLf & "PID|1||" & patientID & "^^^" & assigningAuthority & "^MR||" & patientLastName & "^" & patientFirstName & "^" & middle_name & "^^^^L||" & patientDOB & "|" & patientSex & "|"
        Else
            ' Comparing a String to Nothing with = is also true for an empty string, so an empty
            ' e-mail adds nothing.
            If e_mail = Nothing Then
                eMailSql = ""
            Else
                eMailSql = "^~^NET^^" & e_mail
            End If

            ' Without patient_authority_b one MR identifier is written. With it, the same patient
            ' ID repeats as an SS identifier after ~, and the e-mail component is added after the
            ' phone.
            If patient_authority_b = "" Then
                PIDrow = vbCrLf & "PID|1||" & patientID & "^^^" & assigningAuthority & "^MR||" & patientLastName & "^" & patientFirstName & "^" & middle_name & "^^^^L|" & mother_last_name & "^" & mother_first_name & "|" & patientDOB & "|" & patientSex & "||" & raceID & "^" & race & "^" & raceIDType & "|" & address & "^^" & city & "^" & state & "^" & zip & "^USA^" & addressType & "||^" & phoneCode & "^PH^^^" & areaCode & "^" & phoneNumber & "|||||||||" & ethnicID & "^" & ethnicGroup & "^" & ethnicIDType & "|"
            Else
                PIDrow = vbCrLf & "PID|1||" & patientID & "^^^" & assigningAuthority & "^MR~" & patientID & "^^^" & patient_authority_b & "^SS||" & patientLastName & "^" & patientFirstName & "^" & middle_name & "^^^^L|" & mother_last_name & "^" & mother_first_name & "|" & patientDOB & "|" & patientSex & "||" & raceID & "^" & race & "^" & raceIDType & "|" & address & "^^" & city & "^" & state & "^" & zip & "^USA^" & addressType & "||^" & phoneCode & "^PH^^^" & areaCode & "^" & phoneNumber & eMailSql & "|||||||||" & ethnicID & "^" & ethnicGroup & "^" & ethnicIDType & "|"
            End If
        End If
        MakePID = PIDrow

    End Function

    ''' <summary>
    ''' MSH is the only segment built without a leading line break, because it opens Message251. It
    ''' fixes the delimiters ^~\&amp;, a constant sending application, message type VXU^V04,
    ''' processing P, version 2.5.1, and the acknowledgment codes AL and ER.
    ''' </summary>
    Private Function MakeMSH(ByVal sendingFacility As String, ByVal receivingApp As String, ByVal receivingFacility As String, ByVal messageDT As String, ByVal messageID As String) As String
        Dim MSHrow As String


        MSHrow = "MSH|^~\&|CHIROWRITE|" & sendingFacility & "|" & receivingApp & "|" & receivingFacility & "|" & messageDT & "||VXU^V04^VXU_V04|" & messageID & "|P|2.5.1|||AL|ER"

        Return MSHrow

    End Function

End Class
