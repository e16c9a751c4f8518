Imports System.Data.SqlClient
Imports System.Reflection
Imports Xunit
Imports C1.Win.C1FlexGrid
Imports Melralin.Solutions.globals
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>
''' The Meaningful Use statistics screen and its patient lists, on rows made here for 2024: provider A
''' (9201) with four patients seen in the year (Adams, Baker, Clark, Frank), Davis seen only before and
''' after it, Evans seen by provider B (9202), who also has Clark; provider C (9203) has no visits.
''' Expected figures are counted by hand from those rows (see Seed).
''' </summary>
Public Class MuTests

    Private Const ProviderA As Integer = 9201, ProviderB As Integer = 9202, ProviderC As Integer = 9203
    Private Shared bSeeded As Boolean

    ''' <summary>Runs the insert once for each row of values.</summary>
    Private Shared Sub Insert(ByVal text As String, ParamArray rows As Object()())
        For Each values In rows
            Sql(text, values)
        Next
    End Sub

    Private Shared Function Patient(ByVal last As String, ByVal first As String, ByVal born As Date, ByVal race As String, ByVal ethnicity As Integer,
                                    ByVal language As Integer, Optional ByVal direct As String = Nothing, Optional ByVal rep As String = Nothing) As Integer
        Return CInt(Sql("insert into patient (last_name, first_name, date_of_birth, sex, race, ethnicity_id, language_id, direct_email, rep_email_address, status) " &
                         "values (@p0, @p1, @p2, 'F', @p3, @p4, @p5, @p6, @p7, 'Active') select scope_identity()", last, first, born, race, ethnicity, language, direct, rep))
    End Function

    Private Shared Function CaseOf(ByVal patientId As Integer, ByVal provider As Integer) As Integer
        Return CInt(Sql("insert into cases (patient_id, provider_id) values (@p0, @p1) select scope_identity()", patientId, provider))
    End Function

    ''' <summary>A visit; treating is the daily treatment's provider, DBNull for a treatment row without one, Nothing for no treatment row.</summary>
    Private Shared Function Visit(ByVal patientId As Integer, ByVal caseId As Integer, ByVal day As Date, ByVal office As Boolean, ByVal treating As Object,
                                  Optional ByVal noKnownProblems As String = Nothing) As Integer
        Dim id As Integer = CInt(Sql("insert into visits (patient_id, case_id, visit_date, visit_type_id, no_known_problems) values (@p0, @p1, @p2, @p3, @p4) select scope_identity()",
                                      patientId, caseId, day, If(office, 9601, 9602), noKnownProblems))
        If treating IsNot Nothing Then Sql("insert into phys_exam_daily_treatments (visit_id, treating_provider_id) values (@p0, @p1)", id, treating)
        Return id
    End Function

    Private Shared Sub Vitals(ByVal visitId As Integer, ByVal bp1 As String, ByVal bp2 As String, ByVal feet As String, ByVal inches As String, ByVal weight As String)
        Sql("insert into phy_exam_vital_men_post (visit_id, vital_bp_part1, vital_bp_part2, vital_height_feet, vital_height_inches, vital_weight) values (@p0, @p1, @p2, @p3, @p4, @p5)",
             visitId, bp1, bp2, feet, inches, weight)
    End Sub

    ''' <summary>The rows, once per run (the database is shared by the tests).</summary>
    Private Shared Sub Seed()
        Connect()
        If bSeeded Then Return
        bSeeded = True
        Sql("insert into providers (provider_id, first_name, last_name, rcopia_user_id) values (9201, 'Amy', 'Mu-Alpha', 'mu_a') " &
             "insert into providers (provider_id, first_name, last_name, rcopia_user_id) values (9202, 'Ben', 'Mu-Beta', 'mu_b') " &
             "insert into providers (provider_id, first_name, last_name, rcopia_user_id) values (9203, 'Cy', 'Mu-Gamma', 'mu_c') " &
             "insert into visit_type (visit_type_id, office_visit) values (9601, 'Y') insert into visit_type (visit_type_id, office_visit) values (9602, 'N')")
        Dim adams = Patient("MuAdams", "Ann", #1/1/1950#, "White", 1, 1, direct:="ann@direct.test")
        Dim baker = Patient("MuBaker", "Bob", #6/1/2021#, "", 1, 1)
        Dim clark = Patient("MuClark", "Cora", #5/5/1980#, "Asian", 1, 1, rep:="cora.rep@mail.test")
        Dim davis = Patient("MuDavis", "Dan", #3/3/1990#, "White", 1, 1)
        Dim evans = Patient("MuEvans", "Eve", #7/7/1945#, "White", 1, 1)
        Dim frank = Patient("MuFrank", "Fay", #2/2/2000#, "Black", 1, 0, direct:="fay@direct.test")
        Dim cAdams = CaseOf(adams, ProviderA), cBaker = CaseOf(baker, ProviderA), cClark = CaseOf(clark, ProviderB)
        Dim cDavis = CaseOf(davis, ProviderA), cEvans = CaseOf(evans, ProviderA), cFrank = CaseOf(frank, ProviderA)
        ' A's year: Adams (treated by A), Baker (treatment row without provider, A's case), Clark (treated by A on
        ' B's case), Frank (no treatment row, A's case). B's year: Clark's second visit (no treatment row, B's
        ' case) and Evans (treated by B on A's case). Davis only before and after the year.
        Dim vAdams = Visit(adams, cAdams, #2/10/2024#, True, ProviderA)
        Visit(adams, cAdams, #12/15/2023#, True, ProviderA)
        Dim vBaker = Visit(baker, cBaker, #3/5/2024#, False, DBNull.Value, "Y")
        Dim vClark = Visit(clark, cClark, #4/4/2024#, True, ProviderA)
        Dim vClarkB = Visit(clark, cClark, #4/5/2024#, True, Nothing)
        Dim vDavis = Visit(davis, cDavis, #12/15/2023#, True, ProviderA)
        Visit(davis, cDavis, #1/10/2025#, True, ProviderA)
        Visit(evans, cEvans, #6/6/2024#, True, ProviderB)
        Dim vFrank = Visit(frank, cFrank, #8/8/2024#, True, Nothing)
        For Each v In {vAdams, vClarkB, vDavis, vFrank}
            Sql("insert into phys_exam_diagnosis (visit_id, diagnostic_id) values (@p0, 1)", v)
        Next
        Vitals(vAdams, "120", "80", "5", "6", "150")
        Vitals(vBaker, "", "", "3", "0", "30")
        Vitals(vClark, "130", "85", Nothing, Nothing, Nothing)
        Vitals(vFrank, Nothing, Nothing, "5", "4", "130")
        Vitals(vDavis, "110", "70", "6", "0", "180")
        Insert("insert into patient_medications (patient_id, medication, status) values (@p0, @p1, @p2)",
               {adams, "Lisinopril", "Active"}, {clark, "Ibuprofen", "Inactive"}, {frank, "No Known Medications", "Active"},
               {evans, "Aspirin", "Active"})
        Insert("insert into patient_medication_allergy (patient_id, medication, status) values (@p0, @p1, @p2)",
               {adams, "Penicillin", "Active"}, {baker, "Sulfa", "Inactive"}, {clark, "Codeine", "Active"}, {frank, "No Known Allergies", "Active"})
        Insert("insert into patient_prescriptions (patient_id, provider, created_dt, completion_action, send_method, formulary) values (@p0, @p1, @p2, @p3, @p4, @p5)",
               {adams, "mu_a", #2/10/2024#, "Sent", "Surescripts", "Y"}, {adams, "mu_a", #2/10/2024#, "Printed", "", "N"},
               {frank, "mu_a", #8/8/2024#, "", Nothing, Nothing}, {clark, "mu_a", #4/4/2024#, "Sent", "Surescripts", "N"},
               {frank, "mu_a", #12/31/2024 10:00:00 AM#, "Sent", "Fax", "Y"}, {davis, "mu_a", #1/5/2025#, "Sent", "Surescripts", "Y"},
               {evans, "mu_b", #6/6/2024#, "Sent", "Surescripts", "Y"})
        Sql("insert into medicalhistory (patient_id, case_id, snomed_ct_id) values (@p0, @p1, 449868002)", adams, cAdams)
        Sql("insert into medicalhistory (patient_id, case_id, snomed_ct_id) values (@p0, @p1, 0)", frank, cFrank)
        Sql("insert into orders (order_id, description, result_type) values (9301, 'CBC', 'Y') insert into orders (order_id, description, result_type) values (9302, 'Lipid panel', 'Y') " &
             "insert into orders (order_id, description, result_type) values (9303, 'Chest X-Ray', 'N')")
        Insert("insert into patient_orders (patient_order_id, patient_id, order_type, status, provider_id, create_dt) values (@p0, @p1, @p2, @p3, @p4, @p5) " &
               "insert into patient_orders_detail (patient_id, patient_order_id, order_id) values (@p1, @p0, @p6)",
               {9401, adams, "lab", "Completed", ProviderA, #2/10/2024#, 9301}, {9402, frank, "lab", "Pending", ProviderA, #8/8/2024#, 9301},
               {9403, clark, "XRay", "Completed", ProviderA, #4/4/2024#, 9303}, {9404, adams, "XRay", "Pending", ProviderA, #2/10/2024#, 9303},
               {9407, frank, "XRay", "Completed", ProviderA, #8/8/2024#, 9303}, {9405, evans, "lab", "Completed", ProviderB, #6/6/2024#, 9301},
               {9406, davis, "lab", "Completed", ProviderA, #1/5/2025#, 9301}, {9408, adams, "lab", "Completed", ProviderA, #12/20/2023#, 9301})
        Sql("insert into patient_orders_detail (patient_id, patient_order_id, order_id) values (@p0, 9401, 9302)", adams)
        Insert("insert into patient_lab_results (lab_result_id, patient_id, patient_order_id, order_id, create_dt) values (@p0, @p1, @p2, @p3, @p4)",
               {9501, adams, 9401, 9301, #2/12/2024#}, {9502, adams, 9401, 9302, #2/12/2024#}, {9503, evans, 9405, 9301, #6/7/2024#},
               {9504, davis, 9406, 9301, #1/6/2025#}, {9505, adams, 9408, 9301, #1/3/2024#}, {9506, adams, 9401, 9301, #2/13/2024#})
        Sql("insert into patient_images (patient_id, patient_order_id, order_id, image_path) values (@p0, 9403, 9303, 'chest.jpg')", clark)
        Sql("insert into patient_reminders_status (patient_id, decision_id, provider_id, action, communicate_by_preference, communication_dt) values (@p0, 9701, 9201, 'Done', 'Y', '3/1/2024')", adams)
        Sql("insert into patient_reminders_status (patient_id, decision_id, provider_id, action, communicate_by_preference, communication_dt) values (@p0, 9701, 9202, 'Done', 'N', '3/2/2024')", evans)
        ' Timely access (TIME) and clinical summaries (SUMM): sent, failed, without a request date, out of the year,
        ' and Adams's summary asked for twice on the day of her visit.
        Insert("insert into patient_communication (communication_id, patient_id, communication_type, request_dt, create_dt, business_days, success) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
               {9801, adams, "TIME", #2/10/2024#, #2/11/2024#, 1, "Y"}, {9802, adams, "SUMM", #2/10/2024#, #2/11/2024#, 1, "Y"},
               {9803, frank, "TIME", Nothing, #8/9/2024#, 1, "Y"}, {9804, frank, "SUMM", #8/8/2024#, #8/12/2024#, 3, "Y"},
               {9805, clark, "SUMM", #4/4/2024#, #4/5/2024#, 1, "N"}, {9806, davis, "SUMM", #12/15/2023#, #12/16/2023#, 1, "Y"},
               {9807, clark, "TIME", #4/4/2024#, #4/4/2024#, 1, "N"}, {9808, adams, "SUMM", #2/10/2024#, #2/11/2024#, 1, "Y"})
        Insert("insert into patient_transition_of_care (transition_id, patient_id, transition_type, transition_status, provider_id, sent_electronic, all_info_present, transition_dt) " &
               "values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
               {9851, adams, "Medication Reconciliation", "Performed", ProviderA, "Y", "Y", #3/1/2024#},
               {9852, frank, "Medication Reconciliation", "Not Performed", ProviderA, "Y", "Y", #8/9/2024#},
               {9858, frank, "Medication Reconciliation", "Performed", ProviderA, "Y", "Y", #1/5/2025#},
               {9853, adams, "Transitioned or Referred", "Performed", ProviderA, "Y", "Y", #3/2/2024#},
               {9854, clark, "Transitioned or Referred", "Performed", ProviderA, "N", "Y", #4/6/2024#},
               {9855, frank, "Transitioned or Referred", "Performed", ProviderA, "Y", "N", #8/9/2024#},
               {9856, davis, "Transitioned or Referred", "Performed", ProviderA, "Y", "Y", #1/5/2025#},
               {9857, evans, "Transitioned or Referred", "Performed", ProviderB, "Y", "Y", #6/7/2024#})
        Insert("insert into direct_email (direct_email_id, in_out, from_email, date_email) values (@p0, 'IN', @p1, @p2)",
               {9901, "ann@direct.test", #5/5/2024#}, {9902, "cora.rep@mail.test", #12/31/2024 3:00:00 PM#}, {9903, "fay@direct.test", #1/5/2025#})
        For Each p In {adams, clark}
            Sql("insert into patient_vdt_activity (patient_id) values (@p0)", p)
        Next
        For Each p In {adams, frank}
            Sql("insert into patient_education (patient_id) values (@p0)", p)
        Next
        For Each p In {baker, frank}
            Sql("insert into patient_family_history (patient_id) values (@p0)", p)
        Next
        Sql("insert into patient_note_run (patient_id) values (@p0)", adams)
    End Sub

    ''' <summary>The screen, open, for 2024, the stage and the provider chosen.</summary>
    Private Shared Function Open(ByVal stage As String, ByVal provider As Integer) As MeaningfulUseStatistics
        Seed()
        Dim screen As New MeaningfulUseStatistics()
        screen.Show()
        Find(Of DateTimePicker)(screen, "dtpFromDate").Value = #1/1/2024#
        Find(Of DateTimePicker)(screen, "dtpToDate").Value = #12/31/2024#
        Dim cmbStage = Find(Of ComboBox)(screen, "cmbStage")
        cmbStage.SelectedIndex = cmbStage.FindStringExact(stage)
        Dim cmbProvider = Find(Of Melralin.Solutions.swWindowControls.swComboBox)(screen, "cmbProvider")
        cmbProvider.SelectedValue = provider.ToString()
        Return screen
    End Function

    ''' <summary>Presses Get Stats (no message box may show) and gives each row's eligible, met and rate.</summary>
    Private Shared Function GetStats(ByVal screen As MeaningfulUseStatistics) As String()
        Assert.Empty(MessagesOf(Sub() Find(Of Button)(screen, "pbGetMetrics").PerformClick()))
        Dim grid = Find(Of C1FlexGrid)(screen, "fgMeaningfulUse")
        Return Enumerable.Range(1, grid.Rows.Count - 1).Select(Function(r) $"{grid(r, 1)} {grid(r, 2)} {CDec(grid(r, 3)):0.00}").ToArray()
    End Function

    <Fact>
    Public Sub Stage1GetStatsCountsTheChosenProvidersPatients()
        Using screen = Open("Stage 1", ProviderA)
            Dim stats = GetStats(screen)
            Assert.Equal(18, stats.Length)
            Assert.Equal({"4 3 75.00", "4 2 50.00", "4 3 75.00",   ' problems (Baker: none known), medications, allergies
                          "5 4 80.00", "4 3 75.00",                ' A's 5 prescriptions of the year, 4 completed, 3 of them sent
                          "4 2 50.00",                             ' demographics (Baker: no race, Frank: no language)
                          "4 2 50.00", "4 3 75.00", "3 2 66.67",   ' vitals: all (Baker, 2, needs no BP), height/weight, BP from age 3
                          "3 1 33.33", "3 2 66.67",                ' smoking from age 13, lab results of 3 tests ordered in the year
                          "2 1 50.00",                             ' reminders of A's patients of the age (Evans was seen by B)
                          "4 1 25.00", "4 2 50.00",                ' timely access sent, viewed
                          "3 2 66.67", "4 2 50.00",                ' summaries of 3 office visits (Frank's in 3 days), education
                          "2 1 50.00", "3 2 66.67"},               ' reconciliation in, summaries out
                         stats)
        End Using
        Using screen = Open("Stage 1", ProviderB)
            Assert.Equal("2 1 50.00", GetStats(screen)(0))
        End Using
    End Sub

    <Fact>
    Public Sub Stage2GetStatsCountsTheChosenProvidersPatients()
        Using screen = Open("Stage 2", ProviderA)
            Dim stats = GetStats(screen)
            Assert.Equal(22, stats.Length)
            ' Row 20 (imaging) counts every provider's patients.
            Assert.Equal({"5 4 80.00", "3 2 66.67", "2 1 50.00",   ' order entry: medications, X-rays, labs
                          "4 2 50.00",                             ' prescriptions sent on the formulary
                          "4 2 50.00", "4 2 50.00", "4 3 75.00", "3 2 66.67", "3 1 33.33", "3 2 66.67",
                          "3 1 33.33",                             ' reminders of A's patients with two visits in two years
                          "4 1 25.00", "4 2 50.00",
                          "3 1 33.33", "3 2 66.67",                ' summaries within a day, education at office visits
                          "2 1 50.00", "3 2 66.67", "3 1 33.33",   ' reconciliation in, summaries out, sent electronically
                          "4 2 50.00",                             ' secure messages (Clark's through her representative)
                          "4 2 50.00", "3 1 33.33"},               ' family history, notes at office visits
                         stats.Take(19).Concat(stats.Skip(20)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub OpensWithTheRowsOfTheStageShownAndSwitchingTheStageRebuildsThem()
        Seed()
        Using screen As New MeaningfulUseStatistics()
            screen.Show()
            Dim grid = Find(Of C1FlexGrid)(screen, "fgMeaningfulUse")
            Dim cmbStage = Find(Of ComboBox)(screen, "cmbStage")
            Assert.Equal("Stage 1", cmbStage.Text)
            Assert.Equal(19, grid.Rows.Count)
            Assert.Equal({"Problem List", "> 80%"}, {grid(1, 0), grid(1, 4)})
            Assert.Equal("Summary of Care/Referrals Out", grid(18, 0))
            cmbStage.SelectedIndex = cmbStage.FindStringExact("Stage 2")
            Assert.Equal(23, grid.Rows.Count)
            Assert.Equal("Electronic Notes", grid(22, 0))
        End Using
    End Sub

    ''' <summary>Presses the row's Den (column 5) or Num (column 6) button and reads the list it opens.</summary>
    Private Shared Function PatientList(ByVal screen As MeaningfulUseStatistics, ByVal row As Integer, ByVal col As Integer) As String()
        screen.GetType().GetMethod("fgMeaningfulUse_CellButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(screen, {Nothing, New RowColEventArgs(row, col)})
        Using list = Application.OpenForms.OfType(Of MeaningfulUsePatients)().Single()
            Dim grid = Find(Of DataGridView)(list, "dgvResults")
            Assert.Equal(grid.Rows.Count.ToString(), Find(Of TextBox)(list, "txtCount").Text)
            Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("last_name").Value)).OrderBy(Function(n) n).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub DenAndNumButtonsListThePatientsCounted()
        Using screen = Open("Stage 1", ProviderA)
            GetStats(screen)
            Assert.Equal({"MuAdams", "MuBaker", "MuClark", "MuFrank"}, PatientList(screen, 1, 5))
            Assert.Equal({"MuAdams", "MuBaker", "MuFrank"}, PatientList(screen, 1, 6))
            ' Vitals lists read the temp tables that the batch left on the connection.
            Assert.Equal({"MuAdams", "MuBaker"}, PatientList(screen, 7, 6))
            Assert.Equal({"MuAdams", "MuClark", "MuFrank"}, PatientList(screen, 9, 5))
            ' Smoking's list joins the medical history with *=, so Clark, who has none, is listed too.
            Assert.Equal({"MuAdams", "MuClark", "MuFrank"}, PatientList(screen, 10, 5))
            ' The results of tests ordered in the year, one row each: Adams's three (two of one test).
            Assert.Equal({"MuAdams", "MuAdams", "MuAdams"}, PatientList(screen, 11, 6))
            Assert.Equal({"MuAdams", "MuFrank"}, PatientList(screen, 15, 6))
            Assert.Equal({"MuAdams", "MuBaker"}, PatientList(screen, 12, 5))
        End Using
    End Sub

    <Fact>
    Public Sub AProviderWithNoVisitsGetsZeros()
        Using screen = Open("Stage 1", ProviderC)
            Dim stats = GetStats(screen)
            Assert.All(stats, Sub(s) Assert.Equal("0 0 0.00", s))
        End Using
    End Sub

End Class
