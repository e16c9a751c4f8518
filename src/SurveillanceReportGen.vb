' Finds visits whose diagnoses fall in a given code list and date range, lists them in a grid, and
' exports the selected visit as HL7 surveillance message text. The constructor stores the code
' lists and dates. LoadComplete turns them into SQL, fills fgResults and groups the rows into
' ReportMessage objects per visit. pbExport_Click depends on codeListSQL having been set by
' LoadComplete: it re-queries the selected visit and chains the Make functions into segments. It
' then writes the text to the folder from getSurveillancePath, logs a surveillance_reports row,
' raises updateReports and closes the form.
Imports System.Data.SqlClient
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swdbhelper
Imports System.IO
Public Class SurveillanceReportGen
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
    Dim codeList As New ArrayList
    Dim diagCodeList As New ArrayList
    Dim fromDate, toDate, codeListSQL, diagCodeListSQL, selectSQL As String
    ''' <summary>
    ''' Set once when the form is created, so the MSH and EVN timestamps, the file name and run_dt
    ''' all carry the same instant.
    ''' </summary>
    Dim messageDT As DateTime = DateTime.Now
    Dim reportList As New ArrayList

    ''' <summary>
    ''' Raised only after the file is written and the database row inserted, so the parent refreshes
    ''' only on a completed export.
    ''' </summary>
    Public Event updateReports() 'Event to change display of messages in parent
    ''' <summary>
    ''' Built by plain concatenation, so gApplicationExeDirectory has to end with a path separator
    ''' for this to point inside that directory.
    ''' </summary>
    Dim templateName As String = gApplicationExeDirectory + "templates\HL7_health_surveillance_2.3.1.txt"
    ''' <summary>
    ''' The lists are ArrayList references, not copies, so later changes the caller makes to them
    ''' are seen when LoadComplete builds its SQL.
    ''' </summary>
    Public Sub New(ByVal idCodes As ArrayList, ByVal diagCodes As ArrayList, ByVal fromDT As String, ByVal toDT As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        codeList = idCodes
        diagCodeList = diagCodes
        fromDate = fromDT
        toDate = toDT
    End Sub 'New

    ''' <summary>
    ''' Rows come back sorted by patient, date and visit, so all rows of one visit arrive together.
    ''' Every row becomes a grid row, but a row whose visit_id matches the previous one only adds a
    ''' diagnosis to the last ReportMessage. Example: rows (visit 5, code A), (5, B), (7, C) give
    ''' three grid rows and two ReportMessages, visit 5 holding A and B and visit 7 holding C.
    ''' </summary>
    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        Dim drResult As SqlDataReader
        ' Id entries go through IdListToSql, which throws on any entry that is not a whole number,
        ' so a bad id stops the load before the query runs.
        codeListSQL = IdListToSql(codeList)
        diagCodeListSQL = ArrayListToSql(diagCodeList)
        ' The dates are quoted with single quotes doubled, and BETWEEN includes both end dates.
        selectSQL = "SELECT p.patient_id, p.date_of_birth, p.sex, p.race, p.zip, p.state, dC.description, v.visit_id, " & _
            "visit_date, code, p.first_name, p.last_name, o.name, pr.upin, pr.npi " & _
         "FROM offices o, cases c, providers pr, visits v, phys_exam_diagnosis pED, diagnostic_codes dC, patient p " & _
         "WHERE pED.visit_id = v.visit_id AND pED.diagnostic_id = dC.diagnostic_id AND v.visit_date BETWEEN '" + _
         Replace(fromDate, "'", "''") + "' AND '" + Replace(toDate, "'", "''") + "' AND pED.diagnostic_id IN (" + codeListSQL + ") AND p.patient_id = v.patient_id " + _
         "AND o.office_id = c.office_id AND c.case_id = v.case_id AND v.case_id = c.case_id AND c.provider_id = pr.provider_id ORDER BY p.patient_id, visit_date, v.visit_id"

        drResult = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, selectSQL)

        ' Holds the visit_id of the most recently created ReportMessage, and comparing each row
        ' against it is what does the grouping.
        Dim i As Integer = 0 'save the msgID#
        While (drResult.Read) 'will return multiple rows
            ' The named patient_id and visit_id columns hold the keys the export reads back;
            ' columns 1 to 4 are what the user sees.
            Dim NewRow As C1.Win.C1FlexGrid.Row = fgResults.Rows.Add()
            NewRow.Item("patient_id") = drResult("patient_id")
            NewRow.Item(1) = drResult("visit_date")
            NewRow.Item(2) = drResult("first_name")
            NewRow.Item(3) = drResult("last_name")
            NewRow.Item(4) = drResult("code") + " - " + drResult("description")
            NewRow.Item("visit_id") = drResult("visit_id")
            If (i = CInt(drResult("visit_id"))) Then 'compare to current message
                Dim Diag As New Diagnosis(drResult("code"))
                Diag.setDescription(drResult("description"))
                CType(reportList(reportList.Count - 1), ReportMessage).addDiagnosis(Diag)
            Else
                i = drResult("visit_id") 'add the next number in incremental order
                Dim newReport As New ReportMessage(i)
                newReport.pID = CInt(drResult("patient_id"))
                newReport.pFirstName = drResult("first_name")
                newReport.visitDT = drResult("visit_date")
                ' Nullable columns pass through the NullToEmpty helpers, while first_name and
                ' visit_date are assigned directly from the reader.
                newReport.pDOB = dtNullToEmpty(drResult("date_of_birth")) 'Extra patient info
                newReport.pSex = sNullToEmpty(drResult("sex"))
                newReport.pRace = sNullToEmpty(drResult("race"))
                newReport.pState = sNullToEmpty(drResult("state"))
                newReport.pZip = sNullToEmpty(drResult("zip"))
                newReport.facilityName = sNullToEmpty(drResult("name")) 'Extra facility info
                newReport.upin = sNullToEmpty(drResult("upin"))
                newReport.npi = sNullToEmpty(drResult("npi"))
                Dim Diag As New Diagnosis(drResult("code"))
                Diag.setDescription(drResult("description"))
                newReport.addDiagnosis(Diag)
                reportList.Add(newReport)
            End If

        End While
        drResult.Close()
    End Function
    ''' <summary>
    ''' Joins items with ", " and adds no quoting, so {"A1","B2","C3"} becomes "A1, B2, C3" and an
    ''' empty list gives "". Because the count is held in a Short, a list longer than Short.MaxValue
    ''' makes that conversion throw.
    ''' </summary>
    Public Function ArrayListToSql(ByRef list As ArrayList) As String
        Dim myString As String = ""
        Dim i As Short = 1
        Dim o As String
        Dim count As Short = list.Count
        For Each o In list
            myString = myString + o 'place id code in the string
            If (i <> count) Then 'If not the last item, add a comma
                myString = myString + ", " 'add a comma to avoid ") )"
            End If
            i += 1
        Next o
        Return myString
    End Function
    ''' <summary>
    ''' Each entry is parsed as a Long with invariant culture and written back in canonical form.
    ''' Surrounding spaces and a sign are allowed, so {"007", " 12"} becomes "7, 12". Any
    ''' non-numeric text throws a FormatException, and an empty list gives "".
    ''' </summary>
    Private Function IdListToSql(ByVal list As ArrayList) As String
        Dim ids As New System.Collections.Generic.List(Of String)
        For Each o As Object In list
            ids.Add(Long.Parse(CStr(o), System.Globalization.NumberStyles.Integer, _
                System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next o
        Return System.String.Join(", ", ids.ToArray())
    End Function

    ''' <summary>
    ''' Row indexes of 0 and below are treated as no selection, so only a data row lets the export
    ''' proceed.
    ''' </summary>
    Private Sub pbExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbExport.Click
        Dim drResult As SqlDataReader
        If (fgResults.Row > 0) Then 'If a row is selected
            Dim msg As String = "", selectString, reportFile As String
            ' Uses the same joins and filters as LoadComplete, narrowed to the patient and visit
            ' of the selected grid row. It also adds provider names, ethnicity, county code and
            ' is_icd10.
            selectString = "SELECT p.patient_id, p.sex, pr.provider_id, pr.first_name pr_first_name, pr.last_name pr_last_name, " + _
                    "p.zip, p.race, p.ethnicity_id, v.visit_id, v.visit_date, dc.diagnostic_id, dc.code, dc.description dc_description, dc.is_icd10, p.county_code, " + _
            "p.date_of_birth,  " + _
             "o.name, pr.upin, pr.npi " + _
         "FROM patient p, providers pr, visits v, diagnostic_codes dc, offices o, phys_exam_diagnosis pED, cases c " + _
         "WHERE pED.visit_id = v.visit_id AND pED.diagnostic_id = dC.diagnostic_id AND v.visit_date BETWEEN '" + _
         Replace(fromDate, "'", "''") + "' AND '" + Replace(toDate, "'", "''") + _
         "' AND pED.diagnostic_id IN (" + codeListSQL + ") AND p.patient_id = v.patient_id " + _
         "AND o.office_id = c.office_id AND c.case_id = v.case_id AND v.case_id = c.case_id AND c.provider_id = pr.provider_id" + _
         " AND p.patient_id =  " + fgResults.Item(fgResults.Row, "patient_id").ToString + " AND v.visit_id =  " + _
               fgResults.Item(fgResults.Row, "visit_id").ToString + " ORDER BY p.patient_id, visit_date, v.visit_id"
            drResult = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, selectString)

            ' One full message is built per returned row. A visit with several matching diagnoses
            ' returns several rows, so it yields several messages joined by line breaks. Each
            ' segment builder after MSH starts with a newline, giving the order MSH, EVN, PID,
            ' PV1, three OBX and DG1. The provider's first and last names are concatenated with no
            ' space between them.
            While (drResult.Read) 'will return just one row
                ' The control ID is Now in the current culture.
                msg += If(msg = "", "", ControlChars.NewLine) + MakeMSH(sNullToEmpty(drResult("pr_first_name")) + sNullToEmpty(drResult("pr_last_name")), _
                                sNullToEmpty(drResult("npi")), (Format(messageDT, "yyyyMMddHHmm")).ToString, _
               Now.ToString) + MakeEVN((Format(messageDT, "yyyyMMddHHmm")).ToString, _
                                sNullToEmpty(drResult("pr_first_name")) + sNullToEmpty(drResult("pr_last_name")), _
                                sNullToEmpty(drResult("npi"))) + MakePID(intNullToEmpty(drResult("patient_id")).ToString, _
                                sNullToEmpty(drResult("sex")), sNullToEmpty(drResult("race")), sNullToEmpty(drResult("zip")), _
                                sNullToEmpty(drResult("county_code")), intNullToEmpty(drResult("ethnicity_id"))) + MakePV1(intNullToEmpty(drResult("visit_id")).ToString, _
                                (Format(dtNullToEmpty(drResult("visit_date")), "yyyyMMddHHmm")).ToString) + MakeOBX1() + MakeOBX2("") + MakeOBX3("") + MakeDG1(sNullToEmpty(drResult("code")), _
                                sNullToEmpty(drResult("dc_description")), sNullToEmpty(drResult("is_icd10")))
            End While
            drResult.Close()
            ' The text is shown before the export folder is checked, so it stays visible even when
            ' the export stops below.
            rtResult.Text = msg 'show string in the richtextbox

            ' getSurveillancePath returns the literal "NO PATH" when nothing is configured, so the
            ' comparison must use that exact text.
            Dim fPath = getSurveillancePath()
            If (fPath = "NO PATH") Then
                MessageBox.Show("No export location specified in system settings")
                Exit Sub
            ElseIf (System.IO.Directory.Exists(fPath) = False) Then
                MessageBox.Show("Specified export location does not exist")
                Exit Sub
            End If

            ' No file is written and no row is inserted until a description is present.
            If (txtReportDescrption.Text <> "") Then 'If a description has been entered
                ' "H" gives the hour without a leading zero, so the time part is 90503 at 9:05:03
                ' but 210503 at 21:05:03.
                reportFile = "sur" + Format(messageDT, "MMddyyyy-Hmmss") + ".hl7"
                ' The file goes into the configured folder, with or without a trailing separator.
                Dim myPath As String = Path.Combine(fPath, reportFile)
                ' File.Create replaces any existing file of the same name.
                Dim myFile As FileStream = File.Create(myPath)
                Dim MyTemplate As StreamReader = New StreamReader(templateName)
                ' Closing the writer flushes the text and also closes the underlying FileStream.
                Dim myWriter As StreamWriter = New StreamWriter(myFile)
                myWriter.Write(msg)
                myWriter.Close()
                ' The key comes from GetKey, and run_dt is messageDT converted with the current
                ' culture. The stored file name has no folder, and the raw diagnosis code list is
                ' stored with its quotes doubled.
                selectString = "INSERT INTO surveillance_reports " + _
                "(surveillance_report_id, run_dt, description, report_filename, diagnosis_codes) " + _
                "VALUES (" + GetKey("surveillance_reports", "surveillance_report_id").ToString + ", '" + _
                CStr(messageDT) + "', '" + Replace(txtReportDescrption.Text, "'", "''") + "', '" + reportFile + _
                "', '" + Replace(diagCodeListSQL, "'", "''") + "')"
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, selectString)

                MessageBox.Show("Report generated successfully.")
                ' Raised before Close, so the parent's handlers run while this form is still open.
                RaiseEvent updateReports()
                Me.Close() 'close after raising event
            Else
                MessageBox.Show("A description must be entered to create a surveillance report.")
            End If

        Else
            MessageBox.Show("Select a valid row before trying to export.")
        End If
    End Sub
    ''' <summary>
    ''' Reads surveillance_path from MU_setup and looks only at the first row returned. It returns
    ''' that path when it is non-empty, or "NO PATH" when there are no rows or the value is null or
    ''' empty.
    ''' </summary>
    Public Function getSurveillancePath() As String
        Dim sql As String = "SELECT surveillance_path FROM MU_setup"
        Dim sReader As SqlDataReader
        sReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
        While sReader.Read
            If sNullToEmpty(sReader("surveillance_path")) <> "" Then
                Dim exPath As String = sNullToEmpty(sReader("surveillance_path"))
                sReader.Close()
                Return exPath
            End If
            sReader.Close()
            Return "NO PATH"
        End While
        sReader.Close()
        Return "NO PATH"
    End Function
    ''' <summary>
    ''' Builds the MSH header with field separator | and encoding characters ^~\&amp;. The NPI fills
    ''' both parts of the sending facility, with NPI as the type. The time uses yyyyMMddHHmm, the
    ''' message type is ADT^A01, the processing ID is P and the version is 2.5.1.
    ''' </summary>
    Private Function MakeMSH(ByVal provider As String, ByVal provider_id As String, ByVal messageDT As String, ByVal messageControlID As String) As String
        Dim mshS As String = ""
        mshS = "MSH|^~\&||" + provider_id + "^" + provider_id + "^NPI|||" + messageDT + "||ADT^A01^ADT_A01|" + _
                 messageControlID + "|P|2.5.1|||||||||PH_SS-NoAck^SS Sender^2.16.840.1.114222.4.10.3^ISO"
        Return mshS
    End Function
    Private Function MakeEVN(ByVal recordedDT As String, ByVal provider As String, ByVal provider_id As String) As String
        Dim evn As String
        ' The recorded time goes in the second field, and provider^NPI goes in the seventh after
        ' five empty separators.
        evn = ControlChars.NewLine + "EVN||" + recordedDT + "|||||" + provider + "^" + provider_id + "^NPI"
        Return evn
    End Function

    ''' <summary>
    ''' The sex mapping is exact and case-sensitive, so "Male" gives M but "male", null or any other
    ''' text gives an empty field. The patient id is sent as an MR identifier. In the address, the
    ''' zip goes in the fifth component and the county or parish code in the ninth.
    ''' </summary>
    Private Function MakePID(ByVal patient_id As String, ByVal sex As String, ByVal race_id As String, ByVal zip_code As String, ByVal parish_code As String, ByVal ethnicity_id As Integer) As String
        Dim pid As String
        If (sex = "Male") Then
            sex = "M"
        ElseIf (sex = "Female") Then
            sex = "F"
        Else : sex = ""
        End If
        pid = ControlChars.NewLine + "PID|1||" + patient_id + "^^^^MR||^^^^^^~^^^^^^S|||" + sex + _
        "||" + getRaceCode(race_id) + "^^CDCREC|^^^^" + zip_code + "^^^^" + parish_code + "|||||||||||" + _
            getEthnicCode(ethnicity_id) + "^^CDCREC"
        Return pid
    End Function
    Private Function MakePV1(ByVal visit_id As String, ByVal admitDT As String) As String
        Dim pv1 As String
        ' The visit id is sent with VN as its type, and the visit date, formatted by the caller,
        ' goes in a later field.
        pv1 = ControlChars.NewLine + "PV1|1||||||||||||||||||" + visit_id + "^^^^VN|||||||||||||||||||||||||" + admitDT
        Return pv1
    End Function
    Private Function MakeOBX1() As String
        Dim obx As String
        ' A fixed segment with no inputs; it is the same for every message.
        obx = ControlChars.NewLine + "OBX|1|CWE|SS003^^PHINQUESTION||261QU0200X^Urgent Care^NUCC||||||F"
        Return obx
    End Function
    ''' <summary>
    ''' The export passes "", so the numeric value field is left empty and only the code and unit
    ''' remain.
    ''' </summary>
    Private Function MakeOBX2(ByVal observation_value As String) As String
        Dim obx As String
        obx = ControlChars.NewLine + "OBX|2|NM|21612-7^^LN||" + observation_value + "|a^^UCUM|||||F"
        Return obx
    End Function
    ''' <summary>
    ''' The export passes "", so the text after the eight empty value components is blank.
    ''' </summary>
    Private Function MakeOBX3(ByVal description As String) As String
        Dim obx As String
        obx = ControlChars.NewLine + "OBX|3|CWE|8661-1^^LN||^^^^^^^^" + description + "||||||F"
        Return obx
    End Function
    ''' <summary>
    ''' Only "Y" maps to I10; null, empty, "N" or any other value becomes I9CDX.
    ''' </summary>
    Private Function MakeDG1(ByVal diagnosis_code As String, ByVal description As String, ByVal coding_system As String) As String
        Dim dg1 As String
        If (coding_system = "Y") Then
            coding_system = "I10"
        Else : coding_system = "I9CDX"
        End If
        ' The code, description and coding system form one coded field, and the diagnosis type is
        ' W.
        dg1 = ControlChars.NewLine + "DG1|1||" + diagnosis_code + "^" + description + "^" + coding_system + "|||W"
        Return dg1
    End Function

    ''' <summary>
    ''' Holds one visit and its diagnoses, filled by LoadComplete.
    ''' </summary>
    Class ReportMessage

        Public messageID As Integer
        Public facilityID As String
        Public upin As String
        Public npi As String
        Public facilityName As String
        Public facilityLocation As String
        Public messageDT As DateTime
        Public eventType As String
        ''' <summary>
        ''' Defaults that every ReportMessage starts with, as nothing in this form overwrites them.
        ''' </summary>
        Public versionID As String = "2.3.1"
        Public sendingAppIF As String
        Public sendingAppIDType As String
        Public receivingApp As String
        Public receivingAppID As String
        Public assigningAuthority As String
        Public assigningAuthorityID As String
        Public assigningAuthorityIDType As String
        Public assigningAuthorityNumType As String
        Public pID As Integer
        Public pFirstName As String
        Public pLastName As String
        Public pDOB As DateTime
        Public pSex As String
        Public pStreetAddress As String
        Public pCity As String
        Public pZip As String
        Public pState As String
        Public pCountry As String = "United States or America"
        Public pAddressType As String
        Public pEthnicID As String
        Public pEthnicGroup As String
        Public pEthnicGroupID As String
        Public pRaceID As String
        Public pRace As String
        Public startDT As DateTime
        Public endDT As DateTime
        Public cvxCode As String
        Public vaccination As String
        Public vAmount As String
        Public vUnitsID As String
        Public vUnits As String
        Public vUnitsIDType As String
        Public manufacturerID As String
        Public manufacturerIDType As String
        ''' <summary>
        ''' Each instance gets its own list, so diagnoses added to one visit never appear on
        ''' another.
        ''' </summary>
        Public DiagnosisList As New ArrayList
        Public pClass As String
        Public visitID As Integer
        Public visitDT As DateTime

        Public Sub New()  'Constructor
            MyBase.New()
        End Sub
        ''' <summary>
        ''' LoadComplete uses this constructor, so visitID always matches the visit_id that rows are
        ''' grouped by.
        ''' </summary>
        Public Sub New(ByVal vID As Integer)  'Constructor with parameter
            MyBase.New()
            visitID = vID
        End Sub
        Sub addDiagnosis(ByVal diag As Diagnosis)
            DiagnosisList.Add(diag)
        End Sub
    End Class
    ''' <summary>
    ''' The code is given at construction and the description is set afterwards; getCode and
    ''' getDescription return whatever was last stored.
    ''' </summary>
    Class Diagnosis

        Sub New(ByVal code As String)  'Constructor with parameter
            MyBase.New()
            icdCode = code
        End Sub

        Private icdCode As String
        Private icdText As String
        Private icdDescription As String
        Public Sub setCode(ByVal code As String)
            icdCode = code
        End Sub
        Public Function getCode() As String
            Return icdCode
        End Function
        Public Sub setDescription(ByVal description As String)
            icdDescription = description
        End Sub
        Public Function getDescription() As String
            Return icdDescription
        End Function
    End Class
End Class
