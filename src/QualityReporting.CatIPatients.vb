Imports C1.Win.C1Command.C1CommandHolder
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports Melralin.SDF.Reporting
Imports Newtonsoft
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports C1.Win.C1Report
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports Melralin.Solutions.CIF
Imports System.Runtime.InteropServices
Imports C1.C1Excel.XlsxColor.KnownColor
Imports System.Windows.Forms.ComboBox

Imports Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.PatientWebService
Imports Melralin.Solutions.CDA
Imports melralin.solutions.chirowrite.qrdabuilder
Imports melralin.solutions.globals
Imports melralin.solutions.swdbhelper

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Appends to MeasureStats.PopulationCounts a new entry tagged with PopType whose count and
    ''' every demographic and payer breakdown are taken from the entry at index 0, which is read as
    ''' the initial population. The count is also returned through PopulationCount. For example, if
    ''' entry 0 holds 40 patients (22 female, 18 male), the new entry also reports 40, 22 and 18,
    ''' and PopulationCount becomes 40. Index 0 must already exist, or the Item(0) read fails.
    ''' </summary>
    Private Sub CopyInitialPopToDenominator(ByRef MeasureStats As QDACreator.QualityMeasureStats, ByVal PopType As QDACreator.ObservationPopulationInclusion, ByRef PopulationCount As Integer)
        Dim DenominatorPopulation As New QDACreator.PopulationCounts
        Dim InitialPopulation As New QDACreator.PopulationCounts

        DenominatorPopulation.PopulationType = PopType
        ' Reads the initial population from the first slot, so the caller must have added it
        ' before any other population.
        InitialPopulation = MeasureStats.PopulationCounts.Item(0)
        DenominatorPopulation.PopulationCount = InitialPopulation.PopulationCount
        PopulationCount = DenominatorPopulation.PopulationCount

        DenominatorPopulation.GenderFemale = InitialPopulation.GenderFemale
        DenominatorPopulation.GenderMale = InitialPopulation.GenderMale
        DenominatorPopulation.GenderUndifferentiated = InitialPopulation.GenderUndifferentiated

        DenominatorPopulation.EthnicityHispanic = InitialPopulation.EthnicityHispanic
        DenominatorPopulation.EthnicityNotHispanic = InitialPopulation.EthnicityNotHispanic

        DenominatorPopulation.RaceAmericanIndian = InitialPopulation.RaceAmericanIndian
        DenominatorPopulation.RaceAsian = InitialPopulation.RaceAsian
        DenominatorPopulation.RaceBlack = InitialPopulation.RaceBlack
        DenominatorPopulation.RaceHawaiian = InitialPopulation.RaceHawaiian
        DenominatorPopulation.RaceOther = InitialPopulation.RaceOther
        DenominatorPopulation.RaceWhite = InitialPopulation.RaceWhite

        DenominatorPopulation.PayerMedicare = InitialPopulation.PayerMedicare
        DenominatorPopulation.PayerMedicaid = InitialPopulation.PayerMedicaid
        DenominatorPopulation.PayerPrivate = InitialPopulation.PayerPrivate
        DenominatorPopulation.PayerOther = InitialPopulation.PayerOther
        ' PayersList ends up with whatever value the initial population holds.
        DenominatorPopulation.PayersList = New ArrayList
        DenominatorPopulation.PayersList = InitialPopulation.PayersList

        ' The new entry is added at the end, after whatever populations are already in the list.
        MeasureStats.PopulationCounts.Add(DenominatorPopulation)


    End Sub

    ''' <summary>
    ''' Builds the provider and office header from the selected combo values, then collects one
    ''' CatIPatient per distinct patient_id in cqm_qrda1_list. The rows are ordered by patient_id,
    ''' so all rows for a patient arrive together and the patient can be finished as soon as the id
    ''' changes. Each row goes to the routine for its cms_id with the row's section_type, and the
    ''' finished list is passed to GenerateCatI together with the form's date range as short date
    ''' strings.
    ''' </summary>
    Private Sub BuildQRDACat1()
        Dim cqmQRDA1GenerationList As SqlClient.SqlDataReader
        Dim ProviderNPI As String
        Dim ProviderFirstName As String
        Dim ProviderLastName As String
        Dim OfficeAddress1 As String
        Dim OfficeAddress2 As String
        Dim OfficeName As String
        Dim OfficePhone As String
        Dim OfficeCity As String
        Dim OfficeState As String
        Dim CMSNo As Integer
        Dim ChiroQDAPatientId As Integer
        Dim CurrentPatientId As Integer
        Dim CQMPartList As New ArrayList
        Dim SQLStmt As String
        Dim CurrentCQM As Integer
        Dim ProviderTIN As String
        Dim AdminPerson As New QDACreator.AdminPersonObjStruct
        Dim TreatingProviderEINNo As String
        Dim TreatingProviderId As String = ""
        Dim TreatingProviderNPI As String = ""
        Dim ProviderWaiverSigned As String
        Dim CurrentPatientInfo As New QDACreator.CatIPatient
        Dim OfficeObj As New QDACreator.ProviderObjStruct
        Dim StateCode As String
        Dim ZipCode As String
        Dim CQM As Integer

        ProviderNPI = ""
        ProviderFirstName = ""
        ProviderLastName = ""
        OfficeName = ""
        OfficeAddress1 = ""
        OfficeAddress2 = ""
        OfficeCity = ""
        OfficeState = ""
        OfficePhone = ""
        StateCode = ""
        ZipCode = ""
        TreatingProviderEINNo = ""

        ' Both a provider and an office are required because their SelectedValue is converted with
        ' CInt and put into the queries below.
        If cmbProvider.Text = "" Then
            MessageBox.Show("You must select a provider to get Quality Measures.")
            Return
        End If

        If cmbOffice.Text = "" Then
            MessageBox.Show("You must select an office to get Quality Measures.")
            Return
        End If


        ' Reads the provider row by the selected provider_id. Only the first row is used, and if
        ' none is found the name fields stay empty.
        SQLStmt = "select tax_ein_no" _
                & ", npi" _
                & ", waiver_signed" _
                & ", first_name" _
                & ", last_name" _
                & " from providers" _
                & " where provider_id = " & CInt(cmbProvider.SelectedValue).ToString
        cqmQRDA1GenerationList = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQLStmt)

        If cqmQRDA1GenerationList.Read Then
            ProviderTIN = sNullToEmpty(cqmQRDA1GenerationList.Item(0))
            ' Column 1 is npi, so TreatingProviderId carries the NPI value that later becomes
            ' OfficeObj.ProviderID.
            TreatingProviderId = sNullToEmpty(cqmQRDA1GenerationList.Item(1))
            ProviderWaiverSigned = sNullToEmpty(cqmQRDA1GenerationList.Item(2))
            ProviderFirstName = sNullToEmpty(cqmQRDA1GenerationList.Item("first_name"))
            ProviderLastName = sNullToEmpty(cqmQRDA1GenerationList.Item("last_name"))
        End If
        cqmQRDA1GenerationList.Close()

        ' Office details come from the selected office_id. Missing columns become empty strings
        ' through sNullToEmpty.
        SQLStmt = "select name" _
                & ", address1" _
                & ", address2" _
                & ", city" _
                & ", state" _
                & ", zip" _
                & ", phone1" _
                & " from offices" _
                & " where office_id = " & CInt(cmbOffice.SelectedValue).ToString
        cqmQRDA1GenerationList = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQLStmt)

        If cqmQRDA1GenerationList.Read Then
            OfficeName = sNullToEmpty(cqmQRDA1GenerationList.Item("name"))
            OfficeAddress1 = sNullToEmpty(cqmQRDA1GenerationList.Item("address1"))
            OfficeAddress2 = sNullToEmpty(cqmQRDA1GenerationList.Item("address2"))
            OfficeCity = sNullToEmpty(cqmQRDA1GenerationList.Item("city"))
            OfficeState = sNullToEmpty(cqmQRDA1GenerationList.Item("state"))
            ZipCode = sNullToEmpty(cqmQRDA1GenerationList.Item("zip"))
            OfficePhone = sNullToEmpty(cqmQRDA1GenerationList.Item("phone1"))
        End If
        cqmQRDA1GenerationList.Close()

        ' The provider structure mixes sources: the ID and display name come from the provider
        ' row, while the phone and address, including the organization name, come from the office
        ' row.
        OfficeObj.ProviderID = TreatingProviderId
        OfficeObj.Name = ProviderFirstName & " " & ProviderLastName
        OfficeObj.Phone1.Telephone = OfficePhone
        OfficeObj.Address.OrganizationName = OfficeName
        OfficeObj.Address.Street1 = OfficeAddress1
        OfficeObj.Address.Street2 = OfficeAddress2
        OfficeObj.Address.City = OfficeCity
        OfficeObj.Address.State = OfficeState
        OfficeObj.Address.PostalCode = ZipCode

        ' The administrative person is always titled "Dr." and named after the selected provider.
        AdminPerson.Title = "Dr."
        AdminPerson.FirstName = ProviderFirstName
        AdminPerson.LastName = ProviderLastName

        ' open reader
        SQLStmt = "select cms_id" _
                & ", patient_id" _
                & ", section_type" _
                & " from cqm_qrda1_list" _
                & " order by patient_id, section_type"

        ' Ordering by patient_id and then section_type keeps each patient's rows together, which
        ' the grouping below depends on, and runs each patient's sections in ascending
        ' section_type order.
        cqmQRDA1GenerationList = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQLStmt)

        ' Column 0 (cms_id) chooses the measure routine, and column 2 (section_type) is passed to
        ' it as the section number.
        Do While cqmQRDA1GenerationList.Read()
            CurrentCQM = intNullToEmpty(cqmQRDA1GenerationList.Item(0))
            CurrentPatientId = intNullToEmpty(cqmQRDA1GenerationList.Item(1))
            CMSNo = intNullToEmpty(cqmQRDA1GenerationList.Item(2))

            ' Grouping on a change of patient: ChiroQDAPatientId starts at 0, so the first row
            ' only initializes. For rows (7,50),(7,68),(9,50), patient 7 is initialized on row one
            ' and reused on row two, then row three pushes patient 7 into CQMPartList and
            ' initializes patient 9.
            If CurrentPatientId <> ChiroQDAPatientId Then
                If ChiroQDAPatientId <> 0 Then
                    CQMPartList.Add(CurrentPatientInfo)
                End If
                ' Clearing the variable before InitializePatient means the next patient starts
                ' from empty demographics and a fresh QMList.
                CurrentPatientInfo = Nothing
                InitializePatient(CurrentPatientInfo, CurrentPatientId)
                ChiroQDAPatientId = CurrentPatientId
            End If
            CQM = CurrentCQM
            ' Only these ten cms_id values are handled; rows with any other value are read but add
            ' nothing to the patient.
            Select Case CQM
                Case 50
                    CMS50_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 68
                    CMS68_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 69
                    CMS69_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 123
                    CMS123_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 127
                    CMS127_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 138
                    CMS138_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 139
                    CMS139_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 147
                    CMS147_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 165
                    CMS165_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
                Case 166
                    CMS166_QRDA1(CurrentPatientInfo, CurrentPatientId, CMSNo)
            End Select

        Loop

        cqmQRDA1GenerationList.Close()
        ' The loop only pushes a patient when the id changes, so the last patient read is added
        ' here after the reader closes.
        CQMPartList.Add(CurrentPatientInfo)
        ' now run patient list
        Dim CQMQRDAGen As New QDACreator
        ' The from and to dates are sent as short date strings formatted by the current culture.
        CQMQRDAGen.GenerateCatI(dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, OfficeObj, AdminPerson, CQMPartList)


    End Sub


    ''' <summary>
    ''' Fills Patient.PatientObj from the patient row, joined to the ethnicity and language
    ''' descriptions. It then replaces QMList with ten measure entries in a fixed order (CMS 50, 68,
    ''' 69, 123, 127, 138, 139, 147, 165, 166), each with its own empty PatientDataSection. Measure
    ''' routines look up their entry by position, so inserting or reordering entries here changes
    ''' which measure they write into.
    ''' </summary>
    Private Sub InitializePatient(ByRef Patient As QDACreator.CatIPatient, ByVal PatientId As Integer)
        Dim PatientInfoFromDb As SqlClient.SqlDataReader
        Dim SQLStmt As String
        Dim CurrentQualityMeasure As New QDACreator.CatIQualityMeasureStats

        ' QMList is replaced unconditionally, so calling this again for the same patient discards
        ' any measure data already collected.
        Patient.QMList = New ArrayList
        SQLStmt = "select first_name" _
                & ", last_name" _
                & ", sex" _
                & ", date_of_birth" _
                & ", race" _
                & ", ethnicity.description ethnicity" _
                & ", phone_1" _
                & ", ssn" _
                & ", title" _
                & ", language.iso2_code language "
        SQLStmt &= ", address_1" _
                & ", address_2" _
                & ", city" _
                & ", state" _
                & ", zip "
        SQLStmt &= " from patient, ethnicity, language "
        ' The *= operators are SQL Server's legacy left outer join syntax, so a patient with no
        ' matching ethnicity or language row still returns a row with those columns null.
        SQLStmt &= " where patient_id = " & PatientId.ToString _
                & " and patient.ethnicity_id *= ethnicity.ethnicity_id" _
                & " and patient.language_id *= language.language_id "


        PatientInfoFromDb = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, SQLStmt)
        ' If the patient row is missing, PatientObj keeps its defaults, including an unset
        ' PatientID, but the measure list below is still built.
        If PatientInfoFromDb.Read Then
            Patient.PatientObj.PatientID = PatientId.ToString
            Patient.PatientObj.FirstName = sNullToEmpty(PatientInfoFromDb.Item("first_name"))
            Patient.PatientObj.LastName = sNullToEmpty(PatientInfoFromDb.Item("last_name"))
            Patient.PatientObj.Ethnicity.DisplayName = sNullToEmpty(PatientInfoFromDb.Item("ethnicity"))
            ' The ethnicity code is derived from the description text by getEthnicCode, while the
            ' description itself becomes the display name.
            Patient.PatientObj.Ethnicity.Code = getEthnicCode(sNullToEmpty(PatientInfoFromDb.Item("ethnicity")))
            ' Ordinal 3 is date_of_birth in the select list. BirthTime is left unset rather than
            ' given a placeholder date when it is null.
            If Not PatientInfoFromDb.IsDBNull(3) Then
                Patient.PatientObj.BirthTime = dtNullToEmpty(PatientInfoFromDb.Item("date_of_birth")).ToShortDateString
            End If
            Patient.PatientObj.Phone1.Telephone = sNullToEmpty(PatientInfoFromDb.Item("phone_1"))
            Patient.PatientObj.PreferedLanguage = sNullToEmpty(PatientInfoFromDb.Item("language"))
            ' Race code and display name are set only when the race column is non-empty, so a
            ' blank race leaves both at their defaults.
            If sNullToEmpty(PatientInfoFromDb.Item("race")) <> "" Then
                Patient.PatientObj.Race.Code = getRaceCode(sNullToEmpty(PatientInfoFromDb.Item("race")))
                Patient.PatientObj.Race.DisplayName = sNullToEmpty(PatientInfoFromDb.Item("race"))
            End If
            ' Only the exact strings "Male" and "Female" map to the codes M and F. Any other value
            ' leaves Sex.Code unset, while DisplayName below still gets the raw text.
            If sNullToEmpty(PatientInfoFromDb.Item("sex")) = "Male" Then
                Patient.PatientObj.Sex.Code = "M"
            ElseIf sNullToEmpty(PatientInfoFromDb.Item("sex")) = "Female" Then
                Patient.PatientObj.Sex.Code = "F"
            End If
            Patient.PatientObj.Sex.DisplayName = sNullToEmpty(PatientInfoFromDb.Item("sex"))
            Patient.PatientObj.SSN = sNullToEmpty(PatientInfoFromDb.Item("ssn"))
            Patient.PatientObj.Title = sNullToEmpty(PatientInfoFromDb.Item("title"))
            Patient.PatientObj.Address.Street1 = sNullToEmpty(PatientInfoFromDb.Item("address_1"))
            Patient.PatientObj.Address.Street2 = sNullToEmpty(PatientInfoFromDb.Item("address_2"))
            Patient.PatientObj.Address.City = sNullToEmpty(PatientInfoFromDb.Item("city"))
            Patient.PatientObj.Address.State = sNullToEmpty(PatientInfoFromDb.Item("state"))
            Patient.PatientObj.Address.PostalCode = sNullToEmpty(PatientInfoFromDb.Item("zip"))
            ' The address organization name is filled with the patient's first name.
            Patient.PatientObj.Address.OrganizationName = sNullToEmpty(PatientInfoFromDb.Item("first_name"))
        End If
        PatientInfoFromDb.Close()


        ' Resetting to Nothing clears the previous measure's values, so each entry added below
        ' starts from defaults with only the fields set here.
        CurrentQualityMeasure = Nothing
        CurrentQualityMeasure.MeasureTitle = "Closing the referral loop: receipt of specialist report"
        CurrentQualityMeasure.CMS_No = 50
        CurrentQualityMeasure.NQF_No = 0
        CurrentQualityMeasure.VersionNeutralIdentifier = "f58fc0d6-edf5-416a-8d29-79afbfd24dea"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-7aa509de6258"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)


        'Measure 68
        CurrentQualityMeasure = Nothing
        ' CMS 68 sits at index 1 of QMList, right after CMS 50 at index 0.
        CurrentQualityMeasure.MeasureTitle = "Documentation of current medications"
        CurrentQualityMeasure.CMS_No = 68
        CurrentQualityMeasure.NQF_No = 419
        CurrentQualityMeasure.VersionNeutralIdentifier = "9a032d9c-3d9b-11e1-8634-00237d5bf174"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3e93-d1af-013e-a36090b72cc8"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)

        ' Measure 69
        CurrentQualityMeasure = Nothing
        CurrentQualityMeasure.MeasureTitle = "body Mass Index (BMI) screening and follow-up"
        CurrentQualityMeasure.CMS_No = 69
        CurrentQualityMeasure.NQF_No = 421
        CurrentQualityMeasure.VersionNeutralIdentifier = "9a031bb8-3d9b-11e1-8634-00237d5bf174"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3e93-d1af-013e-d6e2b772150d"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)

        ' Measure 123
        CurrentQualityMeasure = Nothing

        CurrentQualityMeasure.MeasureTitle = "Diabetes Foot Exam"
        CurrentQualityMeasure.CMS_No = 123
        CurrentQualityMeasure.NQF_No = 56
        CurrentQualityMeasure.VersionNeutralIdentifier = "c0d72444-7c26-4863-9b51-8080f8928a85"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-5d11abe068eb"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)

        'Measure 127 - Designation of PneumoccalVaccination Status for Older Adults
        CurrentQualityMeasure = Nothing
        CurrentQualityMeasure.MeasureTitle = "Pneumonia Vaccination Status"
        CurrentQualityMeasure.CMS_No = 127
        CurrentQualityMeasure.NQF_No = 43
        CurrentQualityMeasure.VersionNeutralIdentifier = "59657b9b-01bf-4979-a090-8534da1d0516"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-66a79d4a4a23"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)

        'Measure 138
        CurrentQualityMeasure = Nothing
        CurrentQualityMeasure.MeasureTitle = "Tobacco Use: Screening and Cessation Intervation"
        CurrentQualityMeasure.CMS_No = 138
        CurrentQualityMeasure.NQF_No = 28
        CurrentQualityMeasure.VersionNeutralIdentifier = "e35791df-5b25-41bb-b260-673337bc44a8"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-5cd94a4d64fa"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)

        ' Measure 139
        CurrentQualityMeasure = Nothing
        CurrentQualityMeasure.MeasureTitle = "Falls: Screening for future fall risk"
        CurrentQualityMeasure.CMS_No = 139
        CurrentQualityMeasure.NQF_No = 101
        CurrentQualityMeasure.VersionNeutralIdentifier = "bc5b4a57-b964-4399-9d40-667c896f31ea"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-62684f542b66"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)

        ' Measure147 - Preventive Care and Screening: Influenza Immunization

        CurrentQualityMeasure = Nothing
        CurrentQualityMeasure.MeasureTitle = "Preventive Care and Screening: Influenza Immunization"
        CurrentQualityMeasure.CMS_No = 147
        CurrentQualityMeasure.NQF_No = 41
        CurrentQualityMeasure.VersionNeutralIdentifier = "a244aa29-7d11-4616-888a-86e376bfcc6f"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-57f49972361a"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)

        ' Measure 165
        CurrentQualityMeasure = Nothing
        CurrentQualityMeasure.MeasureTitle = "Controlling High Blood Pressure"
        CurrentQualityMeasure.CMS_No = 165
        CurrentQualityMeasure.NQF_No = 18
        CurrentQualityMeasure.VersionNeutralIdentifier = "abdc37cc-bac6-4156-9b91-d1be2c8b7268"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-66bc02da4dee"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)

        ' Measure 166
        CurrentQualityMeasure = Nothing
        CurrentQualityMeasure.MeasureTitle = "Use of Imaging Studies for Low Back Pain"
        CurrentQualityMeasure.CMS_No = 166
        CurrentQualityMeasure.NQF_No = 52
        CurrentQualityMeasure.VersionNeutralIdentifier = "b6016b47-b65d-4be0-866f-1d397886ca89"
        CurrentQualityMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-62790fe42ca1"
        CurrentQualityMeasure.PatientDataSection = New ArrayList
        Patient.QMList.Add(CurrentQualityMeasure)


    End Sub

    ''' <summary>
    ''' Opens a reader on gDBConnection2 with SQLStmt and copies first_name into the patient only
    ''' when a row is returned; the reader is closed either way.
    ''' </summary>
    Private Sub PatientWrapUp(ByRef Patient As QDACreator.CatIPatient, ByVal PatientId As Integer)
        Dim PatientInfoFromDb As SqlClient.SqlDataReader
        Dim SQLStmt As String

        PatientInfoFromDb = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, SQLStmt)
        If PatientInfoFromDb.Read Then
            Patient.PatientObj.FirstName = sNullToEmpty(PatientInfoFromDb.Item("first_name"))
        End If
        PatientInfoFromDb.Close()

    End Sub

    ''' <summary>
    ''' Close the Loop on Referral
    ''' </summary>
    ''' <param name="PatientId">ChiroWrite PatientId</param>
    ''' <remarks></remarks>
    Private Sub CMS50_QRDA1(ByRef Patient As QDACreator.CatIPatient, ByVal PatientId As Integer, ByVal SectionType As Integer)
        ' Adds CMS 50 data to the patient's first measure entry according to SectionType. Section
        ' 1 records the earliest referral in the period that has both a referral code and a
        ' received communication. Section 6 records qualifying office visits and the earliest
        ' referral still lacking a communication code. Sections 2 to 5 add nothing. Each item gets
        ' its code, dates and code-set details from LookupCodeSets with measure number 50.
        Dim ReportList As SqlClient.SqlDataReader
        Dim EncounterForReport As New QDACreator.EncounterPerformedStruct
        Dim InterventionForReport As New QDACreator.InterventionPerformedStruct
        Dim Referrals As Integer
        Dim SQLstmt As String
        Dim CurrentQualityMeasure As QDACreator.CatIQualityMeasureStats
        Dim ReceivedReferral As New QDACreator.CommProviderToProvider
        Dim ReferralCode As Long
        ' The structures start empty so fields not set below keep their defaults when added.
        ReceivedReferral = Nothing
        InterventionForReport = Nothing
        EncounterForReport = Nothing
        ' Index 0 is the CMS 50 entry because InitializePatient adds that measure first, so items
        ' added here land in that entry's PatientDataSection.
        CurrentQualityMeasure = Patient.QMList.Item(0)


        Select Case SectionType
            Case 1
                ' Section 1 requires both the referral start date and the received date to fall
                ' within the form's range, and both codes to be present.
                SQLstmt = "select referral_code, referral_communication_code, start_dt, referral_received_dt from patient_care_additional" _
                    & " where patient_id = " & PatientId.ToString _
                    & " and care_type = 'REFERRAL' and start_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                SQLstmt &= " and referral_code is not null and referral_communication_code is not null"
                SQLstmt &= " and referral_received_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                SQLstmt &= " order by start_dt "
                ReportList = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, SQLstmt)
                ' Only the first row is used. Because the results are ordered by start_dt, that is
                ' the earliest qualifying referral, and any later ones are ignored.
                If ReportList.Read Then
                    InterventionForReport.StartDt = dtNullToEmpty(ReportList.Item("start_dt")).ToShortDateString
                    InterventionForReport.EndDt = dtNullToEmpty(ReportList.Item("start_dt")).ToShortDateString
                    ' The referral code is read as a bigint and stored as text, because
                    ' LookupCodeSets and the report structures take the code as a string.
                    ReferralCode = bigintNullToEmpty(ReportList.Item("referral_code"))
                    InterventionForReport.Code = ReferralCode.ToString
                    LookupCodeSets(50, InterventionForReport.Code, InterventionForReport.CodeSystem, InterventionForReport.CodeSystemName, InterventionForReport.Description, InterventionForReport.ValueSet)
                    CurrentQualityMeasure.PatientDataSection.Add(InterventionForReport)

                    ' The communication is recorded only for a positive code. Its start date is
                    ' the date the report was received, not the referral date.
                    If bigintNullToEmpty(ReportList.Item("referral_communication_code")) > 0 Then
                        ReceivedReferral.StartDt = dtNullToEmpty(ReportList.Item("referral_received_dt")).ToShortDateString
                        ReferralCode = bigintNullToEmpty(ReportList.Item("referral_communication_code"))
                        ReceivedReferral.Code = ReferralCode.ToString
                        LookupCodeSets(50, ReceivedReferral.Code, ReceivedReferral.CodeSystem, ReceivedReferral.CodeSystemName, ReceivedReferral.Description, ReceivedReferral.ValueSet)
                        CurrentQualityMeasure.PatientDataSection.Add(ReceivedReferral)
                    End If

                End If
                ReportList.Close()
            Case 2

            Case 3

            Case 4

            Case 5

            Case 6

                'Office visit codes
                SQLstmt = "select visits.visit_date, cpt_codes.cpt_code from visits, phys_exam_charges, cpt_codes where visits.patient_id = " & PatientId.ToString _
                    & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" _
                    & " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id" _
                    & " and cpt_code in (select code from codes..cqm_value_sets where cms_id = 50" _
                    & " and value_set_name in ('Office Visit','Face-to-Face Interaction'" _
                    & ",'Preventive Care- Initial Office Visit, 0 to 17','Preventive Care - Established Office Visit, 0 to 17','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))"

                ' Finds visits in the date range whose charged CPT code belongs to one of the
                ' listed CMS 50 encounter value sets in codes..cqm_value_sets. Each matching
                ' charge row is one candidate encounter.
                ReportList = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, SQLstmt)
                Do While ReportList.Read
                    ' The encounter is reset on each row so a value set filled by an earlier row
                    ' cannot carry over.
                    EncounterForReport = Nothing
                    EncounterForReport.StartDt = dtNullToEmpty(ReportList.Item("visit_date")).ToShortDateString
                    EncounterForReport.EndDt = dtNullToEmpty(ReportList.Item("visit_date")).ToShortDateString
                    ' Start and end dates are both the visit date, treating each visit as a
                    ' single-day encounter.
                    EncounterForReport.Code = sNullToEmpty(ReportList.Item("cpt_code")).ToString

                    LookupCodeSets(50, EncounterForReport.Code, EncounterForReport.CodeSystem, EncounterForReport.CodeSystemName, EncounterForReport.Description, EncounterForReport.ValueSet)

                    ' A visit is added only when EncounterInList returns false for its date, the
                    ' patient and its value set, so several charges on one visit do not add
                    ' repeated encounters with that date and value set.
                    If Not EncounterInList(dtNullToEmpty(ReportList.Item("visit_date")).ToShortDateString, Patient, EncounterForReport.ValueSet) Then
                        CurrentQualityMeasure.PatientDataSection.Add(EncounterForReport)
                    End If
                Loop
                ReportList.Close()

                'Referrals made
                SQLstmt = "select referral_code, referral_communication_code, start_dt, referral_received_dt from patient_care_additional" _
                    & " where patient_id = " & PatientId.ToString _
                    & " and care_type = 'REFERRAL' and start_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"

                ' Unlike section 1, this picks referrals made in the range that have no
                ' communication code yet, with no condition on the received date.
                SQLstmt &= " and referral_code is not null and referral_communication_code is null"
                SQLstmt &= " order by start_dt "
                ReportList = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, SQLstmt)
                ' As in section 1, only the earliest such referral by start_dt is recorded.
                If ReportList.Read Then
                    InterventionForReport.StartDt = dtNullToEmpty(ReportList.Item("start_dt")).ToShortDateString
                    InterventionForReport.EndDt = dtNullToEmpty(ReportList.Item("start_dt")).ToShortDateString
                    ReferralCode = bigintNullToEmpty(ReportList.Item("referral_code"))
                    InterventionForReport.Code = ReferralCode.ToString

                    LookupCodeSets(50, InterventionForReport.Code, InterventionForReport.CodeSystem, InterventionForReport.CodeSystemName, InterventionForReport.Description, InterventionForReport.ValueSet)

                    CurrentQualityMeasure.PatientDataSection.Add(InterventionForReport)


                End If
                ReportList.Close()


        End Select

    End Sub

End Class
