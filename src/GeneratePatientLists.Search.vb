Imports System.Data.SqlClient
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.swdbhelper

Partial Public Class GeneratePatientLists
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Prepare & Populate ListView Search "
    ''' <summary>
    ''' Builds one SELECT over patient from the form's filters, runs it, and adds one list row per
    ''' patient, with extra columns for any diagnosis, medication or lab filters that are switched
    ''' on. The ByRef parameters are untyped: codeList is enumerated as strings, and fromDate and
    ''' toDate are placed between quotes as given. Every filter is joined with AND, so a patient
    ''' must pass all of them.
    ''' </summary>
    Private Sub PopulateListViewSearch(ByRef codeList, ByRef fromDate, ByRef toDate)
        Dim drDataReader As SqlDataReader
        Dim drDataReader2 As SqlDataReader
        Dim strSQL As String
        Dim strFromClause As String
        ' The clause starts with the referral filter, so it is never exactly " Where " afterwards.
        ' Each later block therefore takes its branch that begins with AND.
        Dim strWhereClause As String = " Where p.referral is null "
        Dim strAddress As String = ""
        Dim strOrderBy As String
        Dim lvItem As ListViewItem
        ' Used only by the OR form of the lab filter, to join one test condition to the next.
        Dim strOr As String
        Dim lrRow As C1.Win.C1FlexGrid.Row
        Dim strSQL2 As String
        Dim lvi As Windows.Forms.ListViewItem
        Dim strCode As String

        strFromClause = " FROM patient p"

        ' Only the name columns are sorted on, so patients with the same last name come back in no
        ' set order.
        strOrderBy = " ORDER BY p.last_name"

        'Remeber to add changes to restore & modify
        strSQL = "SELECT Distinct p.patient_id, p.last_name, p.first_name, p.sex, " & _
                 "p.date_of_birth, p.race, p.address_1, p.state, p.phone_1, p.address_2, p.city, p.zip "

        ' If neither button is checked, both sexes are kept. The two literals differ in case, so
        ' matching 'female' relies on how the database compares text.
        If rbMale.Checked Then
            strWhereClause = strWhereClause & " and p.sex = 'Male' "
        ElseIf rbFemale.Checked Then
            strWhereClause = strWhereClause & " and p.sex = 'female' "
        End If

        ' The age filter needs both a comparison type and a start age. Age is dbo.GetAge from date
        ' of birth to the date dbo.offsetdate returns for gTimeOffset. A comparison type that
        ' matches none of the four texts adds nothing.
        If cmbAgeSearchType.Text <> "" And txtAgeBegin.Text <> "" Then
            ' Between is inclusive at both ends. For example, 40 and 65 give ">= 40 AND <= 65", so
            ' patients aged 40 and 65 are kept. An end age that is not a whole number becomes
            ' NULL, and no patient passes.
            If cmbAgeSearchType.Text = "Between" Then
                If strWhereClause = " Where " Then
                    strWhereClause = strWhereClause & "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) >= " & AgeSqlValue(txtAgeBegin.Text) & " AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) <= " & AgeSqlValue(txtAgeEnd.Text) & " "
                Else
                    strWhereClause = strWhereClause & "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) >= " & AgeSqlValue(txtAgeBegin.Text) & " AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) <= " & AgeSqlValue(txtAgeEnd.Text) & " "
                End If
            ElseIf cmbAgeSearchType.Text = "Greater than or equal to" Then
                If strWhereClause = " Where " Then
                    strWhereClause = strWhereClause & "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) >= " & AgeSqlValue(txtAgeBegin.Text) & " "
                Else
                    strWhereClause = strWhereClause & "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) >= " & AgeSqlValue(txtAgeBegin.Text) & " "
                End If
            ElseIf cmbAgeSearchType.Text = "Less than or equal to" Then
                If strWhereClause = " Where " Then
                    strWhereClause = strWhereClause & "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) <= " & AgeSqlValue(txtAgeBegin.Text) & " "
                Else
                    strWhereClause = strWhereClause & "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) <= " & AgeSqlValue(txtAgeBegin.Text) & " "
                End If
            ElseIf cmbAgeSearchType.Text = "Equal to" Then
                If strWhereClause = " Where " Then
                    strWhereClause = strWhereClause & "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) = " & AgeSqlValue(txtAgeBegin.Text) & " "
                Else
                    strWhereClause = strWhereClause & "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString & ")) = " & AgeSqlValue(txtAgeBegin.Text) & " "
                End If
            End If
        End If

        ' Race is matched on its text, with quotes doubled, so a value that contains an apostrophe
        ' still forms a valid literal.
        If cmbRace.Text <> "" Then
            If strWhereClause = " Where " Then
                strWhereClause = strWhereClause & "p.race = '" & EscapeSqlText(cmbRace.Text) & "' "
            Else
                strWhereClause = strWhereClause & "AND p.race = '" & EscapeSqlText(cmbRace.Text) & "' "
            End If
        End If

        ' Ethnicity and language use the combo's SelectedValue, the id behind the shown text, and
        ' compare it as a quoted string.
        If cmbEthnicity.Text <> "" Then
            If strWhereClause = " Where " Then
                strWhereClause = strWhereClause + "p.ethnicity_id = '" + cmbEthnicity.SelectedValue + "' "
            Else
                strWhereClause = strWhereClause + "AND p.ethnicity_id = '" + cmbEthnicity.SelectedValue + "' "
            End If
        End If

        If cmbLanguage.Text <> "" Then
            If strWhereClause = " Where " Then
                strWhereClause = strWhereClause + "p.language_id = '" + cmbLanguage.SelectedValue + "' "
            Else
                strWhereClause = strWhereClause + "AND p.language_id = '" + cmbLanguage.SelectedValue + "' "
            End If
        End If

        ' Runs only when the code grid's bottom row index is above 0, that is, when rows beyond
        ' row 0 are present.
        If fgQueryCodes.BottomRow > 0 Then
            ' Each codeList entry adds its own IN subquery, placed inside "IN (" as written, so an
            ' entry must already be a comma-separated id list. Because the subqueries are joined
            ' with AND, two entries require a diagnosis from each.
            For Each strCode In codeList
                If strWhereClause = " Where " Then
                    strWhereClause = strWhereClause & "p.patient_id IN (SELECT v.patient_id FROM visits v, phys_exam_diagnosis pED, diagnostic_codes dC " & _
                                        "WHERE v.patient_id = p.patient_id AND pED.visit_id = v.visit_id AND pED.diagnostic_id = dC.diagnostic_id AND pED.diagnostic_id IN (" & _
                                        strCode & ") "

                    ' With the date filter on, only diagnoses on visits dated in the range count.
                    If cbIncludeDate.Checked Then
                        strWhereClause = strWhereClause + " AND v.visit_date BETWEEN '" + fromDate + "' AND '" + toDate + "'"
                    End If
                    strWhereClause = strWhereClause & ") "
                Else
                    strWhereClause = strWhereClause & "AND p.patient_id IN (SELECT v.patient_id FROM visits v, phys_exam_diagnosis pED, diagnostic_codes dC " & _
                                        "WHERE v.patient_id = p.patient_id AND pED.visit_id = v.visit_id AND pED.diagnostic_id = dC.diagnostic_id AND pED.diagnostic_id IN (" & _
                                        strCode & ") "

                    If cbIncludeDate.Checked Then
                        strWhereClause = strWhereClause + " AND v.visit_date BETWEEN '" + fromDate + "' AND '" + toDate + "'"
                    End If
                    strWhereClause = strWhereClause & ") "
                End If
            Next
        End If

        ' The medication filter applies only when a name is entered and either Has or Has Not is
        ' checked.
        If cmbMedications.Text <> "" And (rbHas.Checked Or rbHasNot.Checked) Then
            ' Has keeps patients with at least one record of this exact medication name; with the
            ' date filter on, the effective date must fall in the range.
            If rbHas.Checked Then
                If strWhereClause = " Where " Then
                    strWhereClause = strWhereClause & "p.patient_id IN (SELECT p_meds.patient_id FROM patient_medications p_meds WHERE p_meds.patient_id = p.patient_id AND p_meds.medication = '" & EscapeSqlText(cmbMedications.Text) & "' "
                    If cbIncludeDate.Checked Then
                        strWhereClause = strWhereClause + "AND p_meds.effective_dt BETWEEN '" + fromDate + "' AND '" + toDate + "') "
                    Else
                        strWhereClause = strWhereClause & ") "
                    End If
                Else
                    strWhereClause = strWhereClause & "AND p.patient_id IN (SELECT p_meds.patient_id FROM patient_medications p_meds WHERE p_meds.patient_id = p.patient_id AND p_meds.medication = '" & EscapeSqlText(cmbMedications.Text) & "' "
                    If cbIncludeDate.Checked Then
                        strWhereClause = strWhereClause + "AND p_meds.effective_dt BETWEEN '" + fromDate + "' AND '" + toDate + "') "
                    Else
                        strWhereClause = strWhereClause & ") "
                    End If
                End If
            ElseIf rbHasNot.Checked Then
                If strWhereClause = " Where " Then
                    strWhereClause = strWhereClause & "not exists (SELECT * FROM patient_medications p_meds WHERE p_meds.patient_id = p.patient_id AND p_meds.medication = '" & EscapeSqlText(cmbMedications.Text) & "' "
                    If cbIncludeDate.Checked Then
                        strWhereClause = strWhereClause + "AND p_meds.effective_dt BETWEEN '" + fromDate + "' AND '" + toDate + "') "
                    Else
                        strWhereClause = strWhereClause & ") "
                    End If
                Else
                    strWhereClause = strWhereClause & "AND not exists (SELECT * FROM patient_medications p_meds WHERE p_meds.patient_id = p.patient_id AND p_meds.medication = '" & EscapeSqlText(cmbMedications.Text) & "' "
                    If cbIncludeDate.Checked Then
                        strWhereClause = strWhereClause + "AND p_meds.effective_dt BETWEEN '" + fromDate + "' AND '" + toDate + "') "
                    Else
                        strWhereClause = strWhereClause & ") "
                    End If
                End If
            End If
        End If

        ' Each row of the lab list holds a test name, an operator and a value in subitems 0, 1 and
        ' 2. The operator and value go into the SQL unquoted, and numeric_result='Y' limits the
        ' float conversion to rows flagged as numeric.
        If lvLabResultSearch.Items.Count > 0 Then
            ' With OR, a single subquery holds one bracketed condition per row, and OR appears
            ' before every row but the first. For example, rows "A > 7" and "B >= 160" give
            ' "((test_name = 'A' AND ... > 7 ) OR (test_name = 'B' AND ... >= 160 ))".
            If rbOr.Checked Then
                strOr = "OR "
                If strWhereClause = " Where " Then
                    strWhereClause = strWhereClause & "p.patient_id IN (SELECT p_results.patient_id FROM patient_lab_results p_results " & _
                                     "WHERE p_results.patient_id = p.patient_id AND p_results.numeric_result='Y' AND ("
                    For Each lvi In lvLabResultSearch.Items
                        If lvi.Index = 0 Then
                            strWhereClause = strWhereClause & "(p_results.test_name = '" & EscapeSqlText(lvi.SubItems(0).Text) & "' " & _
                                                                                "AND convert(float,p_results.test_result_value) " & lvi.SubItems(1).Text & " " & lvi.SubItems(2).Text
                            If cbIncludeDate.Checked Then
                                strWhereClause = strWhereClause + " AND p_results.test_date BETWEEN '" + fromDate + "' AND '" + toDate + "') "
                            Else
                                strWhereClause = strWhereClause & ") "
                            End If
                        Else
                            strWhereClause = strWhereClause & strOr & "(p_results.test_name = '" & EscapeSqlText(lvi.SubItems(0).Text) & "' " & _
                                                                                "AND convert(float,p_results.test_result_value) " & lvi.SubItems(1).Text & " " & lvi.SubItems(2).Text
                            If cbIncludeDate.Checked Then
                                strWhereClause = strWhereClause + " AND p_results.test_date BETWEEN '" + fromDate + "' AND '" + toDate + "') "
                            Else
                                strWhereClause = strWhereClause & ") "
                            End If
                        End If
                    Next
                    ' The first ")" closes the OR group and the second closes the IN subquery
                    ' opened above.
                    strWhereClause = strWhereClause & "))"
                Else
                    strWhereClause = strWhereClause & " AND p.patient_id IN (SELECT p_results.patient_id FROM patient_lab_results p_results " & _
                                     "WHERE p_results.patient_id = p.patient_id AND p_results.numeric_result='Y' AND ("
                    For Each lvi In lvLabResultSearch.Items
                        If lvi.Index = 0 Then
                            strWhereClause = strWhereClause & "(p_results.test_name = '" & EscapeSqlText(lvi.SubItems(0).Text) & "' " & _
                                                                                "AND convert(float,p_results.test_result_value) " & lvi.SubItems(1).Text & " " & lvi.SubItems(2).Text
                            If cbIncludeDate.Checked Then
                                strWhereClause = strWhereClause + " AND p_results.test_date BETWEEN '" + fromDate + "' AND '" + toDate + "') "
                            Else
                                strWhereClause = strWhereClause & ") "
                            End If
                        Else
                            strWhereClause = strWhereClause & strOr & "(p_results.test_name = '" & EscapeSqlText(lvi.SubItems(0).Text) & "' " & _
                                                                                "AND convert(float,p_results.test_result_value) " & lvi.SubItems(1).Text & " " & lvi.SubItems(2).Text
                            If cbIncludeDate.Checked Then
                                strWhereClause = strWhereClause + " AND p_results.test_date BETWEEN '" + fromDate + "' AND '" + toDate + "') "
                            Else
                                strWhereClause = strWhereClause & ") "
                            End If
                        End If
                    Next
                    strWhereClause = strWhereClause & "))"
                End If
            Else
                ' With neither OR nor AND checked, the lab list adds no filter at all.
                If rbAnd.Checked Then
                    ' With AND, each row joins its own copy of patient_lab_results, aliased
                    ' p_results0, p_results1 and so on by list index. A patient then needs a
                    ' matching result for every test. Because these joins can repeat a patient,
                    ' the SELECT uses Distinct.
                    For Each lvi In lvLabResultSearch.Items
                        If strWhereClause = " Where " Then
                            ' The alias suffix is the item's index, so it stays unique within one
                            ' query even if tests repeat.
                            strFromClause = strFromClause & ",  patient_lab_results p_results" & lvi.Index.ToString
                            If lvi.Index = 0 Then
                                strWhereClause = strWhereClause & "p_results" & lvi.Index.ToString & ".patient_id = p.patient_id AND p_results" & lvi.Index.ToString & ".numeric_result='Y' AND p_results" & lvi.Index.ToString & ".test_name = '" & EscapeSqlText(lvi.SubItems(0).Text) & "' AND convert(float, p_results" & lvi.Index.ToString & ".test_result_value) " & lvi.SubItems(1).Text & " " & lvi.SubItems(2).Text & " "
                                If cbIncludeDate.Checked Then
                                    strWhereClause = strWhereClause + "AND p_results" + lvi.Index.ToString + ".test_date BETWEEN '" + fromDate + "' AND '" + toDate + "'"
                                End If
                            Else
                                strWhereClause = strWhereClause & "AND p_results" & lvi.Index.ToString & ".patient_id = p.patient_id AND p_results" & lvi.Index.ToString & ".numeric_result='Y' "

                                strWhereClause = strWhereClause & "AND p_results" & lvi.Index.ToString & ".test_name = '" & EscapeSqlText(lvi.SubItems(0).Text) & "' AND convert(float, p_results" & lvi.Index.ToString & ".test_result_value) " & lvi.SubItems(1).Text & " " & lvi.SubItems(2).Text & " "
                                If cbIncludeDate.Checked Then
                                    strWhereClause = strWhereClause + "AND p_results" + lvi.Index.ToString + ".test_date BETWEEN '" + fromDate + "' AND '" + toDate + "'"
                                End If
                            End If
                        Else
                            strFromClause = strFromClause & ",  patient_lab_results p_results" & lvi.Index.ToString
                            If lvi.Index = 0 Then
                                strWhereClause = strWhereClause & "AND p_results" & lvi.Index.ToString & ".patient_id = p.patient_id AND p_results" & lvi.Index.ToString & ".numeric_result='Y' AND p_results" & lvi.Index.ToString & ".test_name = '" & EscapeSqlText(lvi.SubItems(0).Text) & "' AND convert(float, p_results" & lvi.Index.ToString & ".test_result_value) " & lvi.SubItems(1).Text & " " & lvi.SubItems(2).Text & " "
                                If cbIncludeDate.Checked Then
                                    strWhereClause = strWhereClause + "AND p_results" + lvi.Index.ToString + ".test_date BETWEEN '" + fromDate + "' AND '" + toDate + "'"
                                End If
                            Else
                                strWhereClause = strWhereClause & "AND p_results" & lvi.Index.ToString & ".patient_id = p.patient_id AND p_results" & lvi.Index.ToString & ".numeric_result='Y' "

                                strWhereClause = strWhereClause & "AND p_results" & lvi.Index.ToString & ".test_name = '" & EscapeSqlText(lvi.SubItems(0).Text) & "' AND convert(float, p_results" & lvi.Index.ToString & ".test_result_value) " & lvi.SubItems(1).Text & " " & lvi.SubItems(2).Text & " "
                                If cbIncludeDate.Checked Then
                                    strWhereClause = strWhereClause + "AND p_results" + lvi.Index.ToString + ".test_date BETWEEN '" + fromDate + "' AND '" + toDate + "'"
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' If no filter was added, the bare keyword is dropped so the query stays valid.
        If strWhereClause = " Where " Then
            strWhereClause = String.Empty
        End If

        strSQL = strSQL & strFromClause & strWhereClause & strOrderBy

        ' The reader uses gDBConnection1 and is closed in Finally, even when building a row
        ' throws.
        drDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)
        Try

        While drDataReader.Read
            ' Subitems are added in a fixed order: last name, first name, birth date as
            ' yyyy-MM-dd, sex, race, ethnicity, address, phone. The list's column order must match
            ' it.
            lvItem = New ListViewItem(CStr(drDataReader("patient_id")))
            lvItem.SubItems.Add(sNullToEmpty(drDataReader("last_name")))
            lvItem.SubItems.Add(sNullToEmpty(drDataReader("first_name")))
            lvItem.SubItems.Add(dtNullToEmpty(drDataReader("date_of_birth")).ToString("yyyy-MM-dd"))
            lvItem.SubItems.Add(sNullToEmpty(drDataReader("sex")))
            lvItem.SubItems.Add(sNullToEmpty(drDataReader("race")))
            ' Ethnicity is looked up by GetEthnicity for each patient, not read from this query.
            lvItem.SubItems.Add(GetEthnicity(drDataReader("patient_id")))
            ' The address fills two lines: address_1, then ", address_2 " only when address_2 is
            ' not empty, then a line break and "city, state zip".
            strAddress = sNullToEmpty(drDataReader("address_1"))
            If sNullToEmpty(drDataReader("address_2")) <> "" Then
                strAddress = strAddress & ", " & sNullToEmpty(drDataReader("address_2")) & " "
            End If
            strAddress = strAddress & vbCrLf & sNullToEmpty(drDataReader("city")) & ", " & sNullToEmpty(drDataReader("state")) & " " & sNullToEmpty(drDataReader("zip"))
            lvItem.SubItems.Add(strAddress)
            lvItem.SubItems.Add(sNullToEmpty(drDataReader("phone_1")))

            ' One column is added per grid row after row 0, showing that row's code and
            ' description. Every patient gets the same text, because it comes from the grid and
            ' not from the patient's records.
            If bDiagnosisColumn Then
                For Each lrRow In fgQueryCodes.Rows
                    If lrRow.Index > 0 Then
                        lvItem.SubItems.Add("(ICD9: " + fgQueryCodes.Item(lrRow.Index, 1) + ") " + fgQueryCodes.Item(lrRow.Index, 2))
                    End If
                Next
            End If
            ' Adds two columns: the medication name as typed, and the strength GetMedStrength
            ' finds for this patient.
            If bMedColumn Then
                lvItem.SubItems.Add(cmbMedications.Text)
                lvItem.SubItems.Add(GetMedStrength(drDataReader("patient_id"), cmbMedications.Text))
            End If
            If bLabColumn Then
                ' For each lab row, a second query runs for this patient on gDBConnection2. The
                ' outer reader is still open on gDBConnection1, and a SqlConnection allows only
                ' one open reader unless multiple active result sets are turned on.
                For Each lvi In lvLabResultSearch.Items
                    ' The operator and value are joined with no space between them, for example
                    ' ">7", and the query has no ORDER BY, so which matching result is read first
                    ' is not fixed.
                    strSQL2 = "select test_name, test_result_value, test_unit_measure from patient_lab_results where patient_id=" & CStr(drDataReader("patient_id")) & " and test_name='" & EscapeSqlText(lvi.SubItems(0).Text) & "' and numeric_result='Y' AND convert(float,test_result_value)" & lvi.SubItems(1).Text & lvi.SubItems(2).Text
                    drDataReader2 = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, strSQL2)
                    Try
                    ' Only the first matching row is used. When none matches, two empty subitems
                    ' are added so later columns stay aligned with their headers.
                    If drDataReader2.Read Then
                        lvItem.SubItems.Add(sNullToEmpty(drDataReader2("test_name")))
                        lvItem.SubItems.Add(sNullToEmpty(drDataReader2("test_result_value")) & " " & sNullToEmpty(drDataReader2("test_unit_measure")))
                    Else
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                    End If
                    Finally
                    ' Each inner reader is closed before the next lab row opens another on the
                    ' same connection.
                    drDataReader2.Close()
                    End Try
                Next
            End If
            lvPatientList.AddRow(lvItem)
        End While
        Finally
        drDataReader.Close()
        End Try
        ' The audit text holds the main query and the last per-lab query, if any. strSQL2 is
        ' Nothing when no lab query ran, and & treats that as an empty string.
        AuditInsert(Me.ZScreenId, gnCurrentPatientId, 0, 0, "SQL Statement - " & strSQL & " " & strSQL2, "", "patient", "Access Patient List", "A")
        ' With no rows, the optional columns are removed and the user is told no patient matched.
        If lvPatientList.Items.Count = 0 Then
            DeleteExtraColumns()
            MessageBox.Show("Zero records found! No patients meet this criteria.")
        End If
    End Sub

    ''' <summary>
    ''' Turns age text into an integer literal. Integer.TryParse accepts surrounding spaces and
    ''' leading zeros, so " 042" gives "42". Text such as "" or "4.5" gives "NULL", and any
    ''' comparison with NULL in SQL is unknown, so no row passes that condition.
    ''' </summary>
    Private Function AgeSqlValue(ByVal value As String) As String
        Dim nAge As Integer
        If Integer.TryParse(value, nAge) Then
            Return nAge.ToString
        End If
        Return "NULL"
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, for example a'b
    ''' becomes a''b. Nothing is returned unchanged.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function
#End Region


#Region " Changes "

#End Region

End Class
