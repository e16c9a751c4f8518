Imports System.Data.SqlClient
Imports System.Reflection
Imports Xunit
Imports C1.Win.C1FlexGrid
Imports Melralin.Solutions.globals
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>The Reminders screen on rules and patients each test makes (names carry a fresh tag).</summary>
Public Class RemindersTests

    ''' <summary>
    ''' Eight hex characters from a new GUID. xUnit builds a new instance of the class for each
    ''' test, so each test gets its own tag. Rule names, races and last names carry it, which lets a
    ''' test pick out its own rows from anything else in the database.
    ''' </summary>
    Private ReadOnly sTag As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>An active reminder rule, due again after a year; the criteria are set after.</summary>
    Private Function AddRule(ByVal sName As String) As Integer
        ' decision_id is supplied by the insert, so the next id is taken as max + 1; on an empty
        ' table isnull turns the null max into 0 and the first id is 1.
        Dim iId As Integer = CInt(Sql("select isnull(max(decision_id), 0) + 1 from clinical_decisions"))
        ' Every rule starts Active, of type Reminder, due again after 1 Years. Only the name gets
        ' the tag, so a combo can pick it uniquely. The description stays untagged and is what the
        ' details screen shows as the message.
        Sql("insert into clinical_decisions (decision_id, name, description, status, rule_type, freq_count, freq_period) values (@p0, @p1, @p2, 'Active', 'Reminder', 1, 'Years')",
            iId, sName & " " & sTag, "Time for your " & sName)
        Return iId
    End Function

    ''' <summary>
    ''' The birth date is today minus iAge years minus one more day, so the patient has just passed
    ''' a birthday and is exactly iAge whole years old, not on the edge. For example, iAge 70 gives
    ''' a date 70 years and a day ago. The last name "Rem" plus the tag marks the test's patients.
    ''' The return value is the identity the insert produced, read by scope_identity in the same
    ''' batch.
    ''' </summary>
    Private Function AddPatient(ByVal sFirst As String, ByVal sSex As String, ByVal iAge As Integer, Optional ByVal sRace As String = Nothing) As Integer
        Return CInt(Sql("insert into patient (last_name, first_name, sex, date_of_birth, race, contact_pref) values (@p0, @p1, @p2, @p3, @p4, 'Phone'); select scope_identity()",
            "Rem" & sTag, sFirst, sSex, Today.AddYears(-iAge).AddDays(-1), sRace))
    End Function

    ''' <summary>
    ''' Providers get a max + 1 id as well, and always the first name Pat, so the provider combo
    ''' shows one as "&lt;last&gt;, Pat".
    ''' </summary>
    Private Shared Function AddProvider(ByVal sLast As String) As Integer
        Dim iId As Integer = CInt(Sql("select isnull(max(provider_id), 0) + 1 from providers"))
        Sql("insert into providers (provider_id, first_name, last_name) values (@p0, 'Pat', @p1)", iId, sLast)
        Return iId
    End Function

    ''' <summary>Chooses the entry with that text; the blank stage lists by rule.</summary>
    Friend Shared Sub Choose(ByVal combo As ComboBox, ByVal sText As String)
        ' FindIndex returns -1 when no item's text matches, and SelectedIndex = -1 clears the
        ' selection instead of throwing. A text that is not in the list therefore leaves nothing
        ' chosen. With duplicate texts, the first one wins.
        combo.SelectedIndex = combo.Items.Cast(Of Object)().ToList().FindIndex(Function(item) item.ToString() = sText)
    End Sub

    ''' <summary>The patient ids the list shows, in its order.</summary>
    Private Shared Function Listed(ByVal screen As Reminders) As String()
        ' Row 0 is the grid's fixed header and is skipped. Column 2 holds the patient id, as the
        ' pairing with iOlga in the first test shows.
        Return screen.fgReminderList.Rows.Cast(Of Row)().Where(Function(r) r.Index > 0).Select(Function(r) CStr(r(2))).ToArray()
    End Function

    Private Shared Function RowOf(ByVal screen As Reminders, ByVal iPatientId As Integer) As Integer
        ' Listed has no header, so +1 turns its index back into a grid row. For example, the
        ' second listed patient is at index 1, which is grid row 2. An absent patient gives -1 + 1
        ' = 0, the header row.
        Return Array.IndexOf(Listed(screen), iPatientId.ToString()) + 1
    End Function

    Private Shared Sub Key(ByVal grid As C1FlexGrid, ByVal k As Keys)
        ' OnKeyDown is protected on Control, so reflection calls it directly. This makes the grid
        ' react as if the key were pressed, without focus or real input.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(k)})
    End Sub

    ''' <summary>Picks the action in the row's Action cell as a user does (F2, the list, on to the next cell), and ticks Sent By Preference.</summary>
    Private Shared Sub Mark(ByVal screen As Reminders, ByVal iPatientId As Integer, ByVal sAction As String, ByVal bByPreference As Boolean)
        Dim grid As C1FlexGrid = screen.fgReminderList
        grid.Row = RowOf(screen, iPatientId)
        ' Column 3 is the Action cell; ViewCompleted reads Done and Ignore back from it.
        grid.Col = 3
        ' F2 opens the cell's editor, which puts its combo into the grid's Controls. Single then
        ' fails if there is none or more than one.
        Key(grid, Keys.F2)
        grid.Controls.OfType(Of ComboBox)().Single().SelectedItem = sAction
        ' Moving off the Action cell ends the edit, so the chosen action reaches the cell. Column
        ' 4 is Sent By Preference.
        grid.Col = 4
        ' When bByPreference is false, no key is sent and the cell keeps whatever the screen gave
        ' it.
        If bByPreference Then Key(grid, Keys.Space)
    End Sub

    ''' <summary>The first names the list shows, sorted.</summary>
    Private Shared Function Names(ByVal screen As Reminders) As String()
        ' Column 8 is the first name. Sorting makes the assertions independent of the grid's row
        ' order.
        Return screen.fgReminderList.Rows.Cast(Of Row)().Where(Function(r) r.Index > 0).Select(Function(r) CStr(r(8))).OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub ChoosingARuleListsExactlyThePatientsItCatches()
        Dim iFlu As Integer = AddRule("Flu shot")
        ' Flu shot catches women aged 65 or more of the tagged race. Of the five patients below,
        ' only iOlga meets all three: Oscar fails on sex, Yara on age and Rita on race.
        Sql("update clinical_decisions set sex = 'Female', age_condition = 'Greater than or equal to', age_begin = 65, race = @p1 where decision_id = @p0", iFlu, "Race" & sTag)
        Dim iSpine As Integer = AddRule("Spine check")
        ' Diagnostic ids are also supplied as max + 1. The next statement adds code M54.5 and ties
        ' it to the Spine check rule through clinical_decisions_conditions.
        Dim iCode As Integer = CInt(Sql("select isnull(max(diagnostic_id), 0) + 1 from diagnostic_codes"))
        Sql("insert into diagnostic_codes (diagnostic_id, code) values (@p0, 'M54.5'); insert into clinical_decisions_conditions (decision_id, diagnosis_code_id) values (@p1, @p0)", iCode, iSpine)
        Dim iOlga As Integer = AddPatient("Olga", "Female", 70, "Race" & sTag)
        AddPatient("Oscar", "Male", 70, "Race" & sTag)
        AddPatient("Yara", "Female", 40, "Race" & sTag)
        AddPatient("Rita", "Female", 70, "Other")
        Dim iBob As Integer = AddPatient("Bob", "Male", 50)
        ' scope_identity in the same batch is the id of the visit just inserted, so the diagnosis
        ' row hangs on that visit. Bob, with no race and male, can only be caught through this
        ' diagnosis.
        Sql("insert into visits (patient_id, visit_date) values (@p0, @p1); insert into phys_exam_diagnosis (visit_id, diagnostic_id) values (scope_identity(), @p2)", iBob, Today, iCode)

        Using screen As New Reminders()
            screen.Show()
            ' The blank stage switches the screen to listing by rule. The assertion keeps only
            ' rows whose rule name (column 9) ends with the tag, and it sorts on the text after
            ' the first space, so Flu shot comes before Spine check whatever the ids are.
            Choose(screen.cmbStage, "")
            ' No rule chosen: every rule's patients, each with its rule's name.
            Assert.Equal({iOlga & " Flu shot " & sTag, iBob & " Spine check " & sTag},
                         screen.fgReminderList.Rows.Cast(Of Row)().Where(Function(r) CStr(r(9)).EndsWith(sTag)).Select(Function(r) CStr(r(2) & " " & r(9))).OrderBy(Function(t) t.Substring(t.IndexOf(" "c))))
            Choose(screen.cmbReminder, "Flu shot " & sTag)
            Assert.Equal({"Olga"}, Names(screen))
            ' Row 1 is the one patient left. Columns 1, 7, 5, 10 and 11 hold the decision id, last
            ' name, contact preference, frequency count and frequency period.
            Assert.Equal({iFlu.ToString(), "Rem" & sTag, "Phone", "1", "Years"}, {1, 7, 5, 10, 11}.Select(Function(c) CStr(screen.fgReminderList(1, c))))
            Choose(screen.cmbReminder, "Spine check " & sTag)
            Assert.Equal({"Bob"}, Names(screen))
        End Using
    End Sub

    <Fact>
    Public Sub EachKindOfCriterionNarrowsTheList()
        Dim sRace As String = "Race" & sTag
        Dim iAda As Integer = AddPatient("Ada", "Female", 3, sRace)
        Dim iBea As Integer = AddPatient("Bea", "Female", 40, sRace)
        Dim iCal As Integer = AddPatient("Cal", "Male", 70, sRace)
        ' These are the same ethnicity and language ids the Origin rule asks for later, which is
        ' why Bea alone matches it.
        Sql("update patient set ethnicity_id = 2, language_id = 7 where patient_id = @p0", iBea)
        ' Unlike the other ids, this is the max without + 1. The insert adds 1, 2 and 3 to it, so
        ' on an empty table the new ids are 1, 2 and 3.
        Dim iLab As Integer = CInt(Sql("select isnull(max(lab_result_id), 0) from patient_lab_results"))
        ' Ada has A1C 8.1 and LDL 120, and Cal has LDL 190. Either lab (A1C > 7 OR LDL > 160)
        ' catches Ada by her A1C and Cal by his LDL. Both labs (A1C > 7 AND LDL < 160) catches
        ' only Ada, because Cal has no A1C.
        Sql("insert into patient_lab_results (lab_result_id, patient_id, test_name, test_result_value, numeric_result, test_date) values (@p0 + 1, @p1, 'A1C', '8.1', 'Y', @p3), (@p0 + 2, @p1, 'LDL', '120', 'Y', @p3), (@p0 + 3, @p2, 'LDL', '190', 'Y', @p3)",
            iLab, iAda, iCal, Today)
        ' Ada's Metformin dates from 2020 and Cal's from today. The this-year window on Recent
        ' meds therefore keeps only Cal, while Any meds has no dates and catches both.
        Sql("insert into patient_medications (patient_id, medication, effective_dt) values (@p0, 'Metformin', '1/15/2020'), (@p1, 'Metformin', @p2)", iAda, iCal, Today)
        Sql("insert into patient_medication_allergy (patient_id, medication) values (@p0, 'Penicillin')", iBea)
        ' Each rule name maps to the first names it should list, already in alphabetical order
        ' because Names sorts.
        Dim rules As New Dictionary(Of String, String()) From {
            {"Between", {"Bea"}}, {"Under", {"Ada"}}, {"Exactly", {"Cal"}}, {"Origin", {"Bea"}}, {"Allergy", {"Bea"}},
            {"Either lab", {"Ada", "Cal"}}, {"Both labs", {"Ada"}}, {"Recent meds", {"Cal"}}, {"Any meds", {"Ada", "Cal"}}}
        Dim ids As New Dictionary(Of String, Integer)
        For Each sName As String In rules.Keys
            ids(sName) = AddRule(sName)
            Sql("update clinical_decisions set race = @p1, sex = 'All' where decision_id = @p0", ids(sName), sRace)
        Next
        ' Between 30 and 50 keeps Bea at 40. The next two rules keep Ada (age 5 or less) and Cal
        ' (exactly 70).
        Sql("update clinical_decisions set age_condition = 'Between', age_begin = 30, age_end = 50 where decision_id = @p0", ids("Between"))
        Sql("update clinical_decisions set age_condition = 'Less than or equal to', age_begin = 5 where decision_id = @p0", ids("Under"))
        Sql("update clinical_decisions set age_condition = 'Equal to', age_begin = 70 where decision_id = @p0", ids("Exactly"))
        Sql("update clinical_decisions set ethnicity_id = 2, language_id = 7 where decision_id = @p0", ids("Origin"))
        Sql("insert into clinical_decisions_allergy (decision_id, medication) values (@p0, 'Penicillin')", ids("Allergy"))
        Sql("insert into clinical_decisions_laboratory (decision_id, test_name, measure, value, and_or) values (@p0, 'A1C', '>', '7', 'OR'), (@p0, 'LDL', '>', '160', 'OR'), (@p1, 'A1C', '>', '7', 'AND'), (@p1, 'LDL', '<', '160', 'AND')",
            ids("Either lab"), ids("Both labs"))
        ' Recent meds counts only this year's; Any meds, the rule after it, sets no dates.
        Sql("insert into clinical_decisions_medications (decision_id, medication) values (@p0, 'Metformin'), (@p1, 'Metformin'); update clinical_decisions set include_dates = 'Y', from_date = @p2, to_date = @p3 where decision_id = @p0",
            ids("Recent meds"), ids("Any meds"), New Date(Today.Year, 1, 1), New Date(Today.Year, 12, 31))

        Using screen As New Reminders()
            screen.Show()
            Choose(screen.cmbStage, "")
            For Each rule As KeyValuePair(Of String, String()) In rules
                ' The combo is re-chosen for each rule, and the list refreshes to that rule's
                ' patients alone.
                Choose(screen.cmbReminder, rule.Key & " " & sTag)
                Assert.Equal(rule.Value, Names(screen))
            Next
            ' The list of every rule takes each rule's own dates.
            Choose(screen.cmbReminder, "")
            ' Column 9 is the rule name and column 8 the first name. Both Any meds patients are
            ' still expected here, so the combined list does not apply Recent meds' dates to Any
            ' meds.
            Assert.Equal({"Ada", "Cal"}, screen.fgReminderList.Rows.Cast(Of Row)().Where(Function(r) CStr(r(9)) = "Any meds " & sTag).Select(Function(r) CStr(r(8))).OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub StageOneAndTwoListThePatientsDue()
        ' Cody (male, 3) and Adam (male, 40) differ only in age, yet only Cody is expected in
        ' Stage 1.
        Dim iCody As Integer = AddPatient("Cody", "Male", 3)
        AddPatient("Adam", "Male", 40)
        Dim iEdna As Integer = AddPatient("Edna", "Female", 70)
        ' Ivan matches Edna's age but is made Inactive, and he is not expected in Stage 1.
        Sql("update patient set status = 'Inactive' where patient_id = @p0", AddPatient("Ivan", "Male", 70))
        ' Rose gets a Done status today against decision -1, the id that Stage 1 rows carry, and
        ' she is not expected in the list.
        Sql("insert into patient_reminders_status (patient_id, decision_id, action, communication_dt) values (@p0, -1, 'Done', @p1)", AddPatient("Rose", "Female", 70), Today)
        Dim iGreg As Integer = AddPatient("Greg", "Male", 40)
        ' Greg gets two visits today and Owen one. Only Greg is expected in Stage 2.
        Sql("insert into visits (patient_id, visit_date) values (@p0, @p1), (@p0, @p1), (@p2, @p1)", iGreg, Today, AddPatient("Owen", "Male", 40))

        Using screen As New Reminders()
            screen.Show()
            Choose(screen.cmbStage, "Stage 1")
            ' Rows are matched by last name in column 7 and read as "first name, decision id, rule
            ' name", for example "Cody -1 Stage 1". They are not sorted, so the expected arrays
            ' follow the grid's own order.
            Dim mine As Func(Of String()) = Function() screen.fgReminderList.Rows.Cast(Of Row)().Where(Function(r) CStr(r(7)) = "Rem" & sTag).Select(Function(r) CStr(r(8) & " " & r(1) & " " & r(9))).ToArray()
            Assert.Equal({"Cody -1 Stage 1", "Edna -1 Stage 1"}, mine())
            Choose(screen.cmbStage, "Stage 2")
            Assert.Equal({"Greg -2 Stage 2"}, mine())
        End Using
    End Sub

    <Fact>
    Public Sub ApplyRecordsTheDoneAndIgnoredRemindersAndTheDoneOneLeavesTheList()
        Dim iRule As Integer = AddRule("Flu shot")
        ' The only criterion is the tagged race, so all three patients below are listed.
        Sql("update clinical_decisions set race = @p1 where decision_id = @p0", iRule, "Race" & sTag)
        Dim iOlga As Integer = AddPatient("Olga", "Female", 70, "Race" & sTag)
        Dim iWill As Integer = AddPatient("Will", "Male", 70, "Race" & sTag)
        AddPatient("Xena", "Female", 70, "Race" & sTag)
        Dim iProvider As Integer = AddProvider("Prov" & sTag)

        Using screen As New Reminders()
            screen.Show()
            Choose(screen.cmbStage, "")
            Choose(screen.cmbReminder, "Flu shot " & sTag)
            ' iOlga is marked Done and sent by preference, iWill is marked Ignore, and Xena is
            ' left unmarked, so no status row is expected for her.
            Mark(screen, iOlga, "Done", True)
            Mark(screen, iWill, "Ignore", False)
            Choose(screen.cmbProvider, "Prov" & sTag & ", Pat")
            ' Apply asks one confirmation question before writing, and the assertion expects
            ' exactly that text and no other message.
            Assert.Equal({"Do you wish to apply changes to all the modified reminders?"}, MessagesOf(AddressOf screen.pbApply.PerformClick, True))
            ' Ordering by action puts the Done row first and the Ignore row second.
            Dim recorded As DataTable = Melralin.Solutions.swdbhelper.dbHelper.ExecuteDataset(swglobals.gDBConnection1, CommandType.Text,
                "select patient_id, action, communicate_by_preference, provider_id, next_communication_dt from patient_reminders_status where decision_id = @id order by action",
                New SqlParameter("@id", iRule)).Tables(0)
            ' communicate_by_preference is stored as Y or N, and both rows get the provider chosen
            ' on the screen.
            Assert.Equal({iOlga & " Done Y " & iProvider, iWill & " Ignore N " & iProvider},
                         recorded.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0) & " " & r(1) & " " & r(2) & " " & r(3))))
            ' The rule repeats after 1 Years, so the Done row's next date is a year after today.
            ' SchemaTests checks the same date arithmetic on a status insert.
            Assert.Equal(Today.AddYears(1), CDate(recorded.Rows(0)(4)).Date)
            ' Once applied, a Done patient leaves the list, while an unmarked one stays.
            Assert.DoesNotContain("Olga", Names(screen))
            Assert.Contains("Xena", Names(screen))
        End Using
    End Sub

    <Fact>
    Public Sub ApplyWithNothingMarkedOrNoProviderSaysSo()
        Dim iRule As Integer = AddRule("Flu shot")
        Sql("update clinical_decisions set race = @p1 where decision_id = @p0", iRule, "Race" & sTag)
        Dim iOlga As Integer = AddPatient("Olga", "Female", 70, "Race" & sTag)

        Using screen As New Reminders()
            screen.Show()
            Choose(screen.cmbStage, "")
            Choose(screen.cmbReminder, "Flu shot " & sTag)
            ' This first click comes before any row is marked.
            Assert.Equal({"Please apply an action to a reminder before proceeding."}, MessagesOf(AddressOf screen.pbApply.PerformClick))
            Mark(screen, iOlga, "Done", False)
            ' Now an action is set but no provider is, which brings the second message. The count
            ' after it shows that neither click wrote a row.
            Assert.Equal({"Please select a provider for these reminders"}, MessagesOf(AddressOf screen.pbApply.PerformClick))
            Assert.Equal(0, CInt(Sql("select count(*) from patient_reminders_status where decision_id = @p0", iRule)))
        End Using
    End Sub

    <Fact>
    Public Sub ViewCompletedListsTheStatusesBetweenTheDates()
        Dim iRule As Integer = AddRule("Flu shot")
        Dim iOlga As Integer = AddPatient("Olga", "Female", 70)
        Dim iCody As Integer = AddPatient("Cody", "Male", 3)
        ' The rows are iOlga Done Y this year, iCody Ignore N for decision -1 this year, and iOlga
        ' Done N a year earlier, each on February 3.
        Sql("insert into patient_reminders_status (patient_id, decision_id, action, communicate_by_preference, communication_dt) values (@p0, @p1, 'Done', 'Y', @p3), (@p2, -1, 'Ignore', 'N', @p3), (@p0, @p1, 'Done', 'N', @p4)",
            iOlga, iRule, iCody, New Date(Today.Year, 2, 3), New Date(Today.Year - 1, 2, 3))

        Using screen As New Reminders()
            screen.Show()
            Choose(screen.cmbStage, "")
            screen.cbViewCompleted.Checked = True
            ' Rows of the tagged patients are read as first name, action (column 3), preference
            ' (column 4), date (column 6) and rule name (column 9), then sorted.
            Dim mine As Func(Of String()) = Function() screen.fgReminderList.Rows.Cast(Of Row)().Where(Function(r) CStr(r(7)) = "Rem" & sTag).Select(Function(r) String.Join(" ", r(8), r(3), r(4), CDate(r(6)).ToString("yyyy-MM-dd"), r(9))).OrderBy(Function(t) t).ToArray()
            Assert.True(screen.fgReminderList.Cols("date").Visible)
            ' A Y preference shows as True, and N leaves the cell empty, hence the double space.
            ' Decision -1 appears as Stage 1. The year-old row is not among the rows listed under
            ' the screen's starting dates.
            Assert.Equal({"Cody Ignore  " & Today.Year & "-02-03 Stage 1", "Olga Done True " & Today.Year & "-02-03 Flu shot " & sTag}, mine())
            ' Moving the From date back to January 1 of last year brings the earlier Done row into
            ' the list.
            screen.dtpFromDate.Value = New Date(Today.Year - 1, 1, 1)
            Assert.Contains("Olga Done  " & (Today.Year - 1) & "-02-03 Flu shot " & sTag, mine())
        End Using
    End Sub

    <Fact>
    Public Sub ViewDetailsShowsTheAddressPhoneAndRule()
        Dim iRule As Integer = AddRule("Flu shot")
        Sql("update clinical_decisions set race = @p1 where decision_id = @p0", iRule, "Race" & sTag)
        Dim iOlga As Integer = AddPatient("Olga", "Female", 70, "Race" & sTag)
        ' The details screen builds the address below as "street, city, state zip".
        Sql("update patient set address_1 = '12 Main St', city = 'Springfield', state = 'IL', zip = '62701', phone_1 = '555-0100', email_address = 'olga@example.org' where patient_id = @p0", iOlga)

        Using screen As New Reminders()
            screen.Show()
            Choose(screen.cmbStage, "")
            Choose(screen.cmbReminder, "Flu shot " & sTag)
            screen.fgReminderList.Row = RowOf(screen, iOlga)
            ' The details form is found among the open forms. Each Using closes it, so the second
            ' lookup finds only the one the double-click opens.
            screen.pbViewDetails.PerformClick()
            Using details As RemindersDetails = Application.OpenForms.OfType(Of RemindersDetails)().Single()
                ' The message is the rule's description without the tag, since AddRule tags only
                ' the name.
                Assert.Equal({"Rem" & sTag, "Olga", "12 Main St, Springfield, IL 62701", "555-0100", "Phone", "Flu shot " & sTag, "Time for your Flu shot"},
                             {details.txtLastName.Text, details.txtFirstName.Text, details.txtAddress.Text, details.txtPhone.Text, details.txtContactPref.Text, details.txtRuleName.Text, details.txtMessage.Text})
            End Using
            ' A double-click on the row opens them too.
            GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(screen.fgReminderList, {EventArgs.Empty})
            Using details As RemindersDetails = Application.OpenForms.OfType(Of RemindersDetails)().Single()
                Assert.Equal("555-0100", details.txtPhone.Text)
            End Using
        End Using
    End Sub

End Class
