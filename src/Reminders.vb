Imports Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports Melralin.Solutions.swfrmStandard
Imports Melralin.Solutions.globals.swglobals
Imports System
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Builds and works a screen of due patient reminders held in one flex grid, with one row per
''' patient and reminder rule. The grid can show three things. The default view runs every active
''' rule of type Reminder against the patient table. A stage selection replaces that with two fixed
''' patient lists. The completed view shows history from patient_reminders_status over a date range.
''' The user picks an action per row in column 3, and pbApply writes one status row per chosen
''' action before reloading whichever view is showing. All reloads clear the grid from row 1 down,
''' and the combo and checkbox handlers decide which loader runs.
''' </summary>
Public Class Reminders
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
    ''' <summary>
    ''' Set only in LoadComplete. The combo handlers test it, so selection changes fired while the
    ''' combos are filled in the constructor do not reload the grid.
    ''' </summary>
    Dim bLoadComplete As Object = False
    ''' <summary>
    ''' Pipe-separated drop-down list for the action column. The single-space entry lets the user
    ''' clear a choice, and both fgReminderList_AfterEdit and pbApply_Click treat a single space as
    ''' no action.
    ''' </summary>
    Public actionList As String = "Done|Ignore| |"
    Dim editedRows As New ArrayList
    ''' <summary>
    ''' Set by fgReminderList_AfterEdit once an action is picked. pbApply_Click refuses to write
    ''' anything while it is False.
    ''' </summary>
    Dim bModified As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        dtpFromDate.bInitializing = False
        dtpFromDate.bStayFalse = False
        dtpFromDate.Format = DateTimePickerFormat.Short
        dtpFromDate.bSkipValueChangedFormating = True
        dtpToDate.bInitializing = False
        dtpToDate.bStayFalse = False
        dtpToDate.Format = DateTimePickerFormat.Short
        dtpToDate.bSkipValueChangedFormating = True

        ' The category and combo lists are loaded before the reminder text is cleared, so the
        ' grid's first load is not limited to one reminder.
        ReLoadReminderCategories()
        cmbReminder.LoadComboBox()
        cmbStage.LoadComboBox()
        cmbProvider.LoadComboBox()
        ' An empty reminder name counts as Nothing in the loaders, so no name filter is applied.
        cmbReminder.Text = ""
        ' The completed-view range defaults to the whole current calendar year, built by parsing
        ' month/day/year text.
        dtpFromDate.Value = CType("1/1/" + Today.Year.ToString, Date)
        dtpToDate.Value = CType("12/31/" + Today.Year.ToString, Date)

    End Sub

    ''' <summary>
    ''' Sets the flag that enables the combo handlers, splits two column captions over two lines and
    ''' resizes header row 0 to fit them. No value is assigned, so the function returns the Boolean
    ''' default False.
    ''' </summary>
    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        bLoadComplete = True
        Me.fgReminderList.Cols("SentByPreference").Caption = "Sent By" & vbCrLf & "Preference"
        Me.fgReminderList.Cols("ContactPref").Caption = "Contact" & vbCrLf & "Preference"
        Me.fgReminderList.AutoSizeRow(0)

    End Function

    Private Sub Reminders_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Populate the initial list of patients that have reminders due
        RunPatientReminders(Nothing)
    End Sub

    ''' <summary>
    ''' Fills the grid with patients due for reminders. Rules come from clinical_decisions,
    ''' optionally limited to selectedDecision by name. For each rule the method loads its
    ''' diagnosis, medication, allergy, lab and demographic criteria. It then builds one patient
    ''' query whose WHERE clause ANDs those criteria onto a not-already-scheduled test, and inserts
    ''' a grid row for every patient returned. When a stage is selected, the rules are ignored and
    ''' PopulateBasedOnStage fills the grid instead.
    ''' </summary>
    Private Sub RunPatientReminders(ByVal selectedDecision As String)

        Dim arrDecisions As New ArrayList
        Dim arrDescription As New ArrayList
        Dim arrFrequency As New ArrayList
        Dim arrPeriod As New ArrayList
        Dim detailsRow As Row
        Dim arrDiagnoses As New ArrayList
        Dim arrAllergies As New ArrayList
        Dim arrMeds As New ArrayList
        Dim strDecision As String
        Dim strDescription As String
        Dim strRuleDescription As String
        Dim strFrequency As String
        Dim strPeriod As String
        Dim myListViewItem As System.Windows.Forms.ListViewItem
        Dim lvListView1 As New System.Windows.Forms.ListView
        Dim lvListView2 As New System.Windows.Forms.ListView
        Dim bCheckAgePref As Boolean = False
        Dim myReader As SqlDataReader
        Dim strSQL As String
        Dim strSQL2 As String
        Dim strSQLFrom As String
        Dim strSQL3 As String
        Dim strSex As String
        Dim strAgeCondition As String
        Dim strAgeBegin As String
        Dim strAgeEnd As String
        Dim strRace As String
        Dim strEthnicity As String
        Dim strLanguage As String
        Dim strFromDate As String
        Dim strToDate As String
        Dim strIncludeDates As String

        'Retrieve all patients that have reminders due
        'Populate the flexgrids rows with the data
        If ((cmbStage.Text <> "")) Then
            ' A stage selection takes priority over the reminder name, so selectedDecision is not
            ' used on this path.
            PopulateBasedOnStage()
        Else

            ' Row 0 is the header row, so only data rows are removed. With a header only, Count -
            ' 1 is 0 and nothing is removed.
            Me.fgReminderList.Rows.RemoveRange(1, Me.fgReminderList.Rows.Count - 1)

            'Get the decision_id, name,freq_count and freq_period from the rules table
            strSQL = "SELECT decision_id, name, freq_count, freq_period from clinical_decisions where status = 'Active' AND rule_type='Reminder' "
            ' In VB an empty string equals Nothing, so an empty combo text also skips this filter.
            ' Single quotes are doubled so the name stays one SQL string literal.
            If (selectedDecision <> Nothing) Then strSQL += " And name='" & selectedDecision.Replace("'", "''") & "' "
            myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

            ' The rule rows are copied into parallel lists and the reader is closed before the
            ' per-rule queries. Those queries run on the same gDBConnection1, and a connection
            ' serves one open reader at a time.
            While myReader.Read
                arrDecisions.Add(CType(myReader("decision_id"), String))
                arrDescription.Add(sNullToEmpty(myReader("name")))
                arrFrequency.Add(sNullToEmpty(myReader("freq_count")))
                arrPeriod.Add(sNullToEmpty(myReader("freq_period")))
            End While
            myReader.Close()

            ' Index i addresses the same rule in all four parallel lists, so they must keep being
            ' filled together.
            For i = 0 To arrDecisions.Count - 1

                strDecision = CType(arrDecisions.Item(i), String)
                strDescription = CType(arrDescription.Item(i), String)
                strFrequency = CType(arrFrequency.Item(i), String)
                strPeriod = CType(arrPeriod.Item(i), String)
                ' New lists each time keep one rule's criteria from adding to the next rule's
                ' query.
                arrDiagnoses = New ArrayList
                arrMeds = New ArrayList
                lvListView2 = New System.Windows.Forms.ListView
                lvListView1 = New System.Windows.Forms.ListView
                arrAllergies = New ArrayList

                'Initialize arraylist for the patients that were dismissed
                strSQL = "SELECT status_id, decision_id, patient_id, dismissed from clinical_decisions_status where patient_id = " & gnCurrentPatientId.ToString
                myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

                While myReader.Read
                    myListViewItem = New System.Windows.Forms.ListViewItem(CType(myReader("status_id"), String))
                    myListViewItem.SubItems.Add(CType(myReader("decision_id"), String))
                    myListViewItem.SubItems.Add(CType(myReader("patient_id"), String))
                    myListViewItem.SubItems.Add(sNullToEmpty(myReader("dismissed")))
                    lvListView2.Items.Add(myListViewItem)

                End While

                myReader.Close()

                'Get the list of diagnosis codes that make up the rule/decision
                strSQL = "SELECT diagnosis_code_id from clinical_decisions_conditions WHERE decision_id = " & strDecision
                myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

                While myReader.Read
                    'Make sure there are diagnosis codes
                    arrDiagnoses.Add(CType(myReader("diagnosis_code_id"), String))
                End While
                myReader.Close()

                'Get the list of medications that make up the rule/decision
                strSQL = "SELECT DISTINCT medication from clinical_decisions_medications WHERE decision_id= " & strDecision
                myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)


                While myReader.Read
                    ' Quotes are doubled here, at read time, because the names are pasted straight
                    ' into SQL literals below.
                    arrMeds.Add(sNullToEmpty(myReader("medication")).Replace("'", "''"))
                End While
                myReader.Close()

                'Get the list of allergies that make up the rule/decision
                strSQL = "SELECT medication from clinical_decisions_allergy WHERE decision_id= " & strDecision
                myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)


                While myReader.Read
                    arrAllergies.Add(sNullToEmpty(myReader("medication")).Replace("'", "''"))
                End While
                myReader.Close()

                'Get the list of lab results that make up the rule/decision
                strSQL = "SELECT DISTINCT test_name, measure, value, and_or from clinical_decisions_laboratory WHERE decision_id=" & strDecision
                myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

                ' Each lab criterion is kept as a list item. Sub-item 0 is the test name, 1 the
                ' comparison operator text, 2 the value and 3 the and_or joiner.
                While myReader.Read
                    'add the results into the listview
                    myListViewItem = New System.Windows.Forms.ListViewItem(CType(myReader("test_name"), String).Replace("'", "''"))
                    myListViewItem.SubItems.Add(sNullToEmpty(myReader("measure")))
                    myListViewItem.SubItems.Add(CType(myReader("value"), String))
                    myListViewItem.SubItems.Add(sNullToEmpty(myReader("and_or")))
                    lvListView1.Items.Add(myListViewItem)

                End While
                myReader.Close()

                'Get the list of demographics that make up the rule

                strSQL = "SELECT  sex, age_condition,age_begin,age_end,race,ethnicity_id,language_id, description," & _
                    "from_date,to_date,include_dates FROM clinical_decisions WHERE decision_id=" & strDecision
                ' The date fields are reset per rule, so a window from an earlier rule does not
                ' apply to a rule without one.
                strFromDate = Nothing
                strToDate = Nothing
                strIncludeDates = Nothing
                myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)


                While myReader.Read
                    strSex = sNullToEmpty(myReader("sex")).Replace("'", "''")
                    strAgeCondition = sNullToEmpty(myReader("age_condition"))
                    strAgeBegin = sNullToEmpty(myReader("age_begin"))
                    strAgeEnd = sNullToEmpty(myReader("age_end"))
                    strRace = sNullToEmpty(myReader("race")).Replace("'", "''")
                    ' Position 5 is ethnicity_id. Positions 6, 8, 9 and 10 below are language_id,
                    ' from_date, to_date and include_dates in the select list.
                    If myReader.IsDBNull(5) Then
                        strEthnicity = Nothing
                    Else
                        strEthnicity = intNullToEmpty(myReader("ethnicity_id"))
                    End If

                    If myReader.IsDBNull(6) Then
                        strLanguage = Nothing
                    Else
                        strLanguage = intNullToEmpty(myReader("language_id"))
                    End If
                    ' The date window is only used when include_dates holds a non-empty value. The
                    ' from and to values are then pasted into BETWEEN clauses as text.
                    If Not (myReader.IsDBNull(8)) Then strFromDate = sNullToEmpty(myReader("from_date"))
                    If Not (myReader.IsDBNull(9)) Then strToDate = sNullToEmpty(myReader("to_date"))
                    If Not (myReader.IsDBNull(10)) Then strIncludeDates = sNullToEmpty(myReader("include_dates"))
                    strRuleDescription = sNullToEmpty(myReader("description"))

                End While

                myReader.Close()

                'Get all patients that have due reminders

                strSQL2 = " Where not exists(select * from patient_reminders_status prs where prs.patient_id = p.patient_id and prs.decision_id =" & strDecision & " and next_communication_dt> '" & Today.ToShortDateString & "') "

                strSQLFrom = " FROM patient p"

                strSQL3 = " ORDER BY p.last_name ASC"


                'Apply demogrphic filters
                strSQL = "SELECT p.patient_id, p.last_name, p.first_name, p.contact_pref"
                'population gender
                If strSex <> "" And strSex <> "All" Then

                    If strSQL2 = " Where " Then
                        strSQL2 &= " p.sex = '" & strSex & "' "
                    Else
                        strSQL2 &= " and p.sex = '" & strSex & "' "
                    End If


                End If

                ' Age is dbo.GetAge of the birth date against dbo.offsetdate(gTimeOffset). For
                ' example, Between with age_begin 50 and age_end 75 keeps patients aged 50 through
                ' 75 inclusive. The other conditions use only age_begin. An unrecognised condition
                ' adds no age filter.
                If strAgeCondition <> "" And strAgeBegin <> "" Then
                    If strAgeCondition = "Between" Then
                        If strSQL2 = " Where " Then
                            strSQL2 &= "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) >= " & strAgeBegin & " AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) <= " & strAgeEnd & " "
                        Else
                            strSQL2 &= "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) >= " & strAgeBegin & " AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) <= " & strAgeEnd & " "
                        End If
                    ElseIf strAgeCondition = "Greater than or equal to" Then
                        If strSQL2 = " Where " Then
                            strSQL2 &= "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) >= " & strAgeBegin & " "
                        Else
                            strSQL2 &= "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) >= " & strAgeBegin & " "
                        End If
                    ElseIf strAgeCondition = "Less than or equal to" Then
                        If strSQL2 = " Where " Then
                            strSQL2 &= "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) <= " & strAgeBegin & " "
                        Else
                            strSQL2 &= "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) <= " & strAgeBegin & " "
                        End If
                    ElseIf strAgeCondition = "Equal to" Then
                        If strSQL2 = " Where " Then
                            strSQL2 &= "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) = " & strAgeBegin & " "
                        Else
                            strSQL2 &= "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) = " & strAgeBegin & " "
                        End If
                    End If
                End If
                ' Race is matched as text and ethnicity and language as numbers, each only when
                ' the rule sets a value.
                If strRace <> "" Then
                    If strSQL2 = " Where " Then
                        strSQL2 &= "p.race = '" & strRace & "' "
                    Else
                        strSQL2 &= "AND p.race = '" & strRace & "' "
                    End If
                End If
                If strEthnicity <> "" Then
                    If strSQL2 = " Where " Then
                        strSQL2 &= "p.ethnicity_id = " & strEthnicity & " "
                    Else
                        strSQL2 &= "AND p.ethnicity_id = " & strEthnicity & " "
                    End If

                End If
                If strLanguage <> "" Then
                    If strSQL2 = " Where " Then
                        strSQL2 &= "p.language_id = " & strLanguage & " "
                    Else
                        strSQL2 &= "AND p.language_id = " & strLanguage & " "
                    End If

                End If

                'Apply diagnosis filters
                If arrDiagnoses.Count > 0 Then
                    For Each Diagnosis As String In arrDiagnoses
                        If strSQL2 = " Where " Then
                            strSQL2 &= "p.patient_id IN (SELECT v.patient_id FROM visits v, phys_exam_diagnosis pED, diagnostic_codes dC WHERE v.patient_id = p.patient_id AND pED.visit_id = v.visit_id AND pED.diagnostic_id = dC.diagnostic_id" & " AND pED.diagnostic_id IN (" & Diagnosis & ") "
                            If strIncludeDates <> Nothing Then
                                strSQL2 &= " AND v.visit_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "'"
                            End If
                            strSQL2 += ") "

                        Else
                            strSQL2 &= "AND p.patient_id IN (SELECT v.patient_id FROM visits v, phys_exam_diagnosis pED, diagnostic_codes dC WHERE v.patient_id = p.patient_id AND pED.visit_id = v.visit_id AND pED.diagnostic_id = dC.diagnostic_id" & " AND pED.diagnostic_id IN (" & Diagnosis & ") "
                            If strIncludeDates <> Nothing Then
                                strSQL2 &= " AND v.visit_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "'"
                            End If
                            strSQL2 += ") "
                        End If
                    Next
                End If

                'Apply medication filters
                If arrMeds.Count > 0 Then
                    For Each med As String In arrMeds
                        If strSQL2 = " Where " Then
                            strSQL2 &= "p.patient_id IN (SELECT p_meds.patient_id FROM patient_medications p_meds WHERE p_meds.patient_id = p.patient_id AND p_meds.medication = '" & med & "' "
                            If strIncludeDates <> Nothing Then
                                strSQL2 &= "AND p_meds.effective_dt BETWEEN '" & strFromDate & "' AND '" & strToDate & "') "
                            Else
                                strSQL2 += ") "
                            End If
                        Else
                            strSQL2 &= "AND p.patient_id IN (SELECT p_meds.patient_id FROM patient_medications p_meds WHERE p_meds.patient_id = p.patient_id AND p_meds.medication = '" & med & "' "
                            If strIncludeDates <> Nothing Then
                                strSQL2 &= "AND p_meds.effective_dt BETWEEN '" & strFromDate & "' AND '" & strToDate & "') "
                            Else
                                strSQL2 += ") "
                            End If
                        End If
                    Next
                End If

                'Apply allergy filters
                If arrAllergies.Count > 0 Then
                    For Each alleg As String In arrAllergies
                        If strSQL2 = " Where " Then
                            strSQL2 &= "p.patient_id IN (SELECT p_allergy.patient_id FROM patient_medication_allergy p_allergy WHERE p_allergy.patient_id = p.patient_id AND p_allergy.medication = '" & alleg & "' "
                            If strIncludeDates <> Nothing Then
                                strSQL2 &= "AND p_allergy.effective_dt BETWEEN '" & strFromDate & "' AND '" & strToDate & "') "
                            Else
                                strSQL2 += ") "
                            End If
                        Else
                            strSQL2 &= "AND p.patient_id IN (SELECT p_allergy.patient_id FROM patient_medication_allergy p_allergy WHERE p_allergy.patient_id = p.patient_id AND p_allergy.medication = '" & alleg & "' "
                            If strIncludeDates <> Nothing Then
                                strSQL2 &= "AND p_allergy.effective_dt BETWEEN '" & strFromDate & "' AND '" & strToDate & "') "
                            Else
                                strSQL2 += ") "
                            End If
                        End If
                    Next
                End If

                ' Lab criteria are combined by the and_or value of the first lab row only. If that
                ' value is neither OR nor AND, no lab filter is added.
                If lvListView1.Items.Count > 0 Then

                    ' OR mode: one subquery over numeric results where any one listed test
                    ' condition is met.
                    If lvListView1.Items(0).SubItems(3).Text = "OR" Then
                        Dim and_or As String = "OR "

                        If strSQL2 = " Where " Then
                            strSQL2 &= "p.patient_id IN (SELECT p_results.patient_id FROM patient_lab_results p_results WHERE p_results.patient_id = p.patient_id AND p_results.numeric_result='Y' AND ("
                            For Each myListViewItem In lvListView1.Items
                                If myListViewItem.Index = 0 Then
                                    ' The operator and value are pasted in as SQL text. For
                                    ' example, test A1C, measure > and value 9 gives
                                    ' (p_results.test_name = 'A1C' AND
                                    ' convert(float,p_results.test_result_value) > 9).
                                    strSQL2 &= "(p_results.test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float,p_results.test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text
                                    If strIncludeDates <> Nothing Then
                                        strSQL2 &= " AND p_results.test_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "') "
                                    Else
                                        strSQL2 += ") "
                                    End If
                                Else
                                    strSQL2 &= and_or & "(p_results.test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float,p_results.test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text
                                    If strIncludeDates <> Nothing Then
                                        strSQL2 &= " AND p_results.test_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "') "
                                    Else
                                        strSQL2 += ") "
                                    End If
                                End If
                            Next
                            ' Closes the group of ORed conditions and the IN subquery.
                            strSQL2 += "))"
                        Else
                            strSQL2 &= " AND p.patient_id IN (SELECT p_results.patient_id FROM patient_lab_results p_results WHERE p_results.patient_id = p.patient_id AND p_results.numeric_result='Y' AND ("
                            For Each myListViewItem In lvListView1.Items
                                If myListViewItem.Index = 0 Then
                                    strSQL2 &= "(p_results.test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float,p_results.test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text
                                    If strIncludeDates <> Nothing Then
                                        strSQL2 &= " AND p_results.test_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "') "
                                    Else
                                        strSQL2 += ") "
                                    End If
                                Else
                                    strSQL2 &= and_or & "(p_results.test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float,p_results.test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text
                                    If strIncludeDates <> Nothing Then
                                        strSQL2 &= " AND p_results.test_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "') "
                                    Else
                                        strSQL2 += ") "
                                    End If
                                End If
                            Next
                            strSQL2 += "))"
                        End If

                    ElseIf lvListView1.Items(0).SubItems(3).Text = "AND" Then
                        ' DISTINCT is needed because joining several result rows per test would
                        ' repeat a patient.
                        strSQL = "SELECT DISTINCT p.patient_id, p.last_name, p.first_name, p.contact_pref"

                        For Each myListViewItem In lvListView1.Items
                            If strSQL2 = " Where " Then
                                ' The alias suffix is the row index, so two lab rows give
                                ' p_results0 and p_results1, each with its own test condition.
                                strSQLFrom &= ",  patient_lab_results p_results" & myListViewItem.Index.ToString
                                If myListViewItem.Index = 0 Then
                                    strSQL2 &= "p_results" & myListViewItem.Index.ToString & ".patient_id = p.patient_id AND p_results" & myListViewItem.Index.ToString & ".numeric_result='Y' AND p_results" & myListViewItem.Index.ToString & ".test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float,p_results" & myListViewItem.Index.ToString & ".test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text & " "
                                    If strIncludeDates <> Nothing Then
                                        strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".test_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "'"
                                    End If
                                Else
                                    strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".patient_id = p.patient_id AND p_results" & myListViewItem.Index.ToString & ".numeric_result='Y' "
                                    strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float,p_results" & myListViewItem.Index.ToString & ".test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text & " "
                                    If strIncludeDates <> Nothing Then
                                        strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".test_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "'"
                                    End If
                                End If
                            Else
                                strSQLFrom &= ",  patient_lab_results p_results" & myListViewItem.Index.ToString
                                If myListViewItem.Index = 0 Then
                                    strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".patient_id = p.patient_id AND p_results" & myListViewItem.Index.ToString & ".numeric_result='Y' AND p_results" & myListViewItem.Index.ToString & ".test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float,p_results" & myListViewItem.Index.ToString & ".test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text & " "
                                    If strIncludeDates <> Nothing Then
                                        strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".test_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "'"
                                    End If
                                Else
                                    strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".patient_id = p.patient_id AND p_results" & myListViewItem.Index.ToString & ".numeric_result='Y' "
                                    strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float,p_results" & myListViewItem.Index.ToString & ".test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text & " "
                                    If strIncludeDates <> Nothing Then
                                        strSQL2 &= "AND p_results" & myListViewItem.Index.ToString & ".test_date BETWEEN '" & strFromDate & "' AND '" & strToDate & "'"
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                If strSQL2 = " Where " Then
                    strSQL2 = String.Empty
                End If
                ' The final query is the select list, then FROM with any lab joins, then the WHERE
                ' text, then the last-name order.
                strSQL &= strSQLFrom & strSQL2 & strSQL3

                'Retrieve reminder information and setup the flex details table.

                bCheckAgePref = False
                myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

                ' Each row is inserted at row 1, above the rows already there. Patients therefore
                ' end up in reverse last-name order within a rule, and later rules appear above
                ' earlier ones.
                While myReader.Read
                    detailsRow = Me.fgReminderList.Rows.Insert(1)
                    ' Column 1 holds the rule id and column 2 the patient id. pbApply_Click and
                    ' pbViewDetails_Click read both back. Columns 3 and 4 start empty and act as
                    ' the action and sent-by-preference cells.
                    detailsRow.Item(1) = strDecision
                    detailsRow.Item(2) = CType(myReader("patient_id"), String)
                    detailsRow.Item(3) = ""
                    detailsRow.Item(4) = ""
                    detailsRow.Item(5) = sNullToEmpty(myReader("contact_pref"))
                    detailsRow.Item(7) = sNullToEmpty(myReader("last_name"))
                    detailsRow.Item(8) = sNullToEmpty(myReader("first_name"))
                    detailsRow.Item(9) = strDescription
                    detailsRow.Item(10) = strFrequency
                    detailsRow.Item(11) = strPeriod

                End While
                myReader.Close()

            Next

        End If

    End Sub

    ''' <summary>
    ''' Writes one patient_reminders_status row for each grid row that has an action. It only runs
    ''' after an action was picked, a provider is chosen and the user confirms.
    ''' </summary>
    Private Sub pbApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbApply.Click


        'Make sure that changes have been applied to a reminder before proceeding
        If Not bModified Then
            MessageBox.Show("Please apply an action to a reminder before proceeding.")
        Else
            'Modified
            'Make sure that the provider has been selected before
            'processing the request
            If cmbProvider.Text = "" Then
                MessageBox.Show("Please select a provider for these reminders")
            Else

                If MessageBox.Show("Do you wish to apply changes to all the modified reminders?", "Validation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim myRow As Row
                    Dim sCommand As String
                    Dim updatedDate As Date
                    Dim strActionStatus As String

                    updatedDate = Today

                    'Loop through the reminders, if an action was selected for that item
                    'process the request.
                    For Each myRow In fgReminderList.Rows
                        ' Row 0 is the header, so only data rows are processed.
                        If myRow.Index > 0 Then
                            ' An empty or single-space action means the row was not acted on and
                            ' is skipped.
                            If myRow.Item(3) <> Nothing And myRow.Item(3) <> " " Then
                                strActionStatus = "N"
                                ' A checked column 4 is stored as Y in communicate_by_preference,
                                ' otherwise N.
                                If myRow.Item(4) = True Then
                                    strActionStatus = "Y"
                                End If
                                ' The patient id, action and rule id come from columns 2, 3 and 1.
                                ' The communication date is the database's offset date and the
                                ' provider comes from cmbProvider. Stage rows store -1 or -2 as
                                ' decision_id.
                                sCommand = "INSERT into patient_reminders_status (patient_id,communication_dt,action,decision_id,communicate_by_preference, provider_id) values (" + myRow.Item(2) + ",dbo.offsetdate(" + gTimeOffset.ToString + "),'" + myRow.Item(3) + "'," + myRow.Item(1) + ",'" + strActionStatus + "'," + cmbProvider.SelectedValue.ToString + ")"

                                ExecuteNonQuery(gDBConnection1, CommandType.Text, sCommand)
                            End If
                        End If
                    Next

                    'Refresh the list of patients that have due reminders
                    If cbViewCompleted.Checked Then
                        PopulateCompletedReminders(cmbReminder.Text)
                    Else
                        RunPatientReminders(cmbReminder.Text)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows recorded reminder actions whose communication_dt falls between the two date pickers,
    ''' optionally limited to one reminder name and to a stage code. Every query row is inserted at
    ''' the top of the grid.
    ''' </summary>
    Private Sub PopulateCompletedReminders(ByVal reminder As String)

        Dim detailsRow As Row

        Me.fgReminderList.Rows.RemoveRange(1, Me.fgReminderList.Rows.Count - 1)

        ' The *= operator is an outer join on decision_id, so status rows whose id has no
        ' clinical_decisions row, such as the -1 and -2 stage codes, are still returned.
        Dim strSQL As String = "SELECT p.patient_id, p.last_name, p.first_name, p.contact_pref, prs.decision_id, prs.action,prs.communication_dt, cd.name, communicate_by_preference FROM patient_reminders_status prs, patient p, clinical_decisions cd" & " WHERE prs.patient_id = p.patient_id and prs.decision_id *= cd.decision_id " & " and prs.communication_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' "


        If reminder <> Nothing Then
            strSQL &= "and cd.name='" & reminder.Replace("'", "''") & "'"
        End If
        ' Stage 1 and Stage 2 limit the history to decision ids -1 and -2, the codes
        ' PopulateBasedOnStage puts in column 1.
        If cmbStage.Text = "Stage 1" Then
            strSQL &= " and prs.decision_id = -1 "
        ElseIf cmbStage.Text = "Stage 2" Then
            strSQL &= " and prs.decision_id = -2 "
        End If

        Dim strOrderBy As String = " Order by communication_dt asc "

        strSQL &= strOrderBy

        'Retrieve reminder information and setup the flex details table.
        Dim myReader As SqlDataReader
        myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

        ' Rows are read oldest first and each one is inserted at row 1, so the newest action ends
        ' up at the top.
        While myReader.Read
            detailsRow = Me.fgReminderList.Rows.Insert(1)
            detailsRow.Item(1) = CType(myReader("decision_id"), String)
            detailsRow.Item(2) = CType(myReader("patient_id"), String)
            detailsRow.Item(3) = sNullToEmpty(myReader("action"))
            ' Column 4 is only set for Y, so other rows keep the cell's existing value.
            If sNullToEmpty(myReader("communicate_by_preference")) = "Y" Then detailsRow.Item(4) = True
            detailsRow.Item(5) = sNullToEmpty(myReader("contact_pref"))
            detailsRow.Item(6) = dtNullToEmpty(myReader("communication_dt"))
            detailsRow.Item(7) = sNullToEmpty(myReader("last_name"))
            detailsRow.Item(8) = sNullToEmpty(myReader("first_name"))
            detailsRow.Item(9) = sNullToEmpty(myReader("name"))
            ' Stage codes have no rule name, so the reminder column shows the stage label instead.
            If intNullToEmpty(myReader("decision_id")) = -1 Then
                detailsRow.Item(9) = "Stage 1"
            ElseIf intNullToEmpty(myReader("decision_id")) = -2 Then
                detailsRow.Item(9) = "Stage 2"
            End If
        End While
        myReader.Close()
    End Sub
    ''' <summary>
    ''' Reloads whichever view is active for the new reminder name, but only after LoadComplete has
    ''' run.
    ''' </summary>
    Private Sub cmbReminder_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbReminder.SelectedIndexChanged
        If bLoadComplete Then
            If cbViewCompleted.Checked Then
                PopulateCompletedReminders(cmbReminder.Text)
            Else
                RunPatientReminders(cmbReminder.Text)
            End If
        End If

    End Sub

    Private Sub pbViewDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewDetails.Click
        Dim remindDetaisl As RemindersDetails
        ' The details form gets the rule id and the patient id from columns 1 and 2 of the
        ' selected row.
        remindDetaisl = New RemindersDetails(fgReminderList.Item(fgReminderList.RowSel, 1), fgReminderList.Item(fgReminderList.RowSel, 2))
        CenterMdiWindow(remindDetaisl)
        remindDetaisl.Show()

    End Sub

    Private Sub fgReminderList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgReminderList.DoubleClick
        ' A double-click does the same as the details button.
        pbViewDetails.PerformClick()
    End Sub

    Private Sub fgReminderList_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgReminderList.BeforeEdit
        'Populate the action column list if the user hasn't selected to view just the Complete
        If e.Col = 3 And Not cbViewCompleted.Checked Then
            Me.fgReminderList.ComboList = actionList
        End If


    End Sub

    Private Sub fgReminderList_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgReminderList.AfterEdit
        'Process Flag
        If Me.fgReminderList.Item(Me.fgReminderList.RowSel, 3) <> " " Then
            bModified = True
        End If

    End Sub

    Private Sub cbViewCompleted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbViewCompleted.CheckedChanged
        ' The completed view shows the date range and the date column and disables apply and
        ' print. Unchecking reverses this and reloads the pending list.
        If cbViewCompleted.Checked Then
            pbApply.Enabled = False
            pbPrint.Enabled = False
            dtpFromDate.Visible = True
            dtpToDate.Visible = True
            lblTo.Visible = True
            lblFrom.Visible = True
            fgReminderList.Cols("date").Visible = True

            PopulateCompletedReminders(cmbReminder.Text)
        Else
            pbApply.Enabled = True
            pbPrint.Enabled = True
            fgReminderList.Cols("date").Visible = False
            dtpFromDate.Visible = False
            dtpToDate.Visible = False
            lblTo.Visible = False
            lblFrom.Visible = False
            'Need to reload the reminders
            RunPatientReminders(cmbReminder.Text)
        End If
    End Sub

    Private Sub pbPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPrint.Click
        Dim rep As ShowReportViewer
        Dim strFrom As String
        Dim strTo As String

        ' Dates go to the report only in the completed view. Otherwise strFrom and strTo stay
        ' Nothing.
        If cbViewCompleted.Checked Then
            strFrom = dtpFromDate.Value.ToString
            strTo = dtpToDate.Value.ToString
        End If

        ' The report is built from the grid as it stands, so it prints the rows currently loaded.
        rep = New ShowReportViewer(fgReminderList, Nothing, strFrom, strTo, Nothing, Nothing, ShowReportViewer.PrintReportsType.Reminders)
        CenterMdiWindow(rep)
        rep.Show()

    End Sub

    Private Sub dtpFromDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFromDate.ValueChanged
        ' Keeps the range ordered. Moving From past To pulls To up to the same date, then the
        ' history reloads.
        If dtpToDate.Value < dtpFromDate.Value Then dtpToDate.Value = dtpFromDate.Value
        PopulateCompletedReminders(cmbReminder.Text)
    End Sub

    Private Sub dtpToDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpToDate.ValueChanged
        ' Moving To before From pulls From back to the same date.
        If dtpToDate.Value < dtpFromDate.Value Then dtpFromDate.Value = dtpToDate.Value
        PopulateCompletedReminders(cmbReminder.Text)
    End Sub

    ''' <summary>
    ''' Lists active patients, meaning status null or Active, for the chosen stage who have no stage
    ''' reminder recorded in the gMeaningfulUseFromDt to gMeaningfulUseToDt period. Each row gets
    ''' code -1 or -2 in column 1 so pbApply_Click records the stage. Any stage text other than
    ''' Stage 1 runs the Stage 2 query.
    ''' </summary>
    Private Sub PopulateBasedOnStage()
        Me.fgReminderList.Rows.RemoveRange(1, Me.fgReminderList.Rows.Count - 1)

        Dim detailsRow As Row
        Dim strSQL As String
        Dim intCode As Integer
        Dim strdescription As String
        Dim myReader As SqlDataReader

        If cmbStage.Text = "Stage 1" Then
            strSQL = "SELECT patient_id, last_name, first_name, contact_pref "
            strSQL &= " from patient "
            strSQL &= " where (status is null or status = 'Active') "
            ' Stage 1 keeps patients aged 5 or under at the period start, or 65 or over at the
            ' period end.
            strSQL &= " and (dbo.GetAge(Date_Of_Birth, '" & gMeaningfulUseFromDt.ToShortDateString & "') <= 5 or dbo.GetAge(Date_Of_Birth, '" & gMeaningfulUseToDt.ToShortDateString & "') >= 65) "
            strSQL &= " and not exists(select * from patient_reminders_status prs where prs.patient_id = patient.patient_id and prs.decision_id = -1 and communication_dt between '" & gMeaningfulUseFromDt.ToShortDateString & "' and '" & gMeaningfulUseToDt.ToShortDateString & "') "
            strSQL &= " order by last_name, first_name "

            intCode = -1
            strdescription = "Stage 1"
        Else
            strSQL = "SELECT patient_id, last_name, first_name, contact_pref "
            strSQL &= " from patient a"
            strSQL &= " where (status is null or status = 'Active') "
            ' With HAVING and no GROUP BY, the subquery returns a row only when the count is at
            ' least 2. So a patient needs two or more visits after the date 24 months before the
            ' period start.
            strSQL &= " and exists (select count(*) from visits v2 where v2.patient_id = a.patient_id and visit_date > '" & gMeaningfulUseFromDt.AddMonths(-24).ToShortDateString & "' having count(*) >= 2 )"
            strSQL &= " and not exists(select * from patient_reminders_status prs where prs.patient_id = a.patient_id and prs.decision_id = -2 and communication_dt between '" & gMeaningfulUseFromDt.ToShortDateString & "' and '" & gMeaningfulUseToDt.ToShortDateString & "') "
            strSQL &= " order by last_name, first_name "

            intCode = -2
            strdescription = "Stage 2"
        End If

        'Retrieve reminder information and setup the flex details table.

        myReader = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

        While myReader.Read
            ' Rows.Add appends rows, so the grid keeps the query's last-name then first-name
            ' order.
            detailsRow = Me.fgReminderList.Rows.Add()
            detailsRow.Item(1) = intCode
            detailsRow.Item(2) = CType(myReader("patient_id"), String)
            detailsRow.Item(3) = ""
            detailsRow.Item(4) = ""
            detailsRow.Item(5) = sNullToEmpty(myReader("contact_pref"))
            detailsRow.Item(7) = sNullToEmpty(myReader("last_name"))
            detailsRow.Item(8) = sNullToEmpty(myReader("first_name"))
            detailsRow.Item(9) = strdescription
        End While


        myReader.Close()
    End Sub


    Private Sub cmbStage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStage.SelectedIndexChanged
        ' Same routing as the reminder combo. With a stage chosen and the completed view off,
        ' RunPatientReminders hands off to PopulateBasedOnStage.
        If bLoadComplete Then
            If cbViewCompleted.Checked Then
                PopulateCompletedReminders(cmbReminder.Text)
            Else
                RunPatientReminders(cmbReminder.Text)
            End If
        End If

    End Sub
End Class
