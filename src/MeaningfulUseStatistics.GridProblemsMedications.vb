' Builds the Meaningful Use statistics screen: it lays out the result grid, computes two
' percentage measures for the chosen provider and date range, and starts an external HealthVault
' statistics process. LoadGridHeader sets two header captions, and LoadGrid fills one row per
' measure with its target threshold, choosing the list by the stage selected in cmbStage. Each
' MEASURE_ function runs one T-SQL batch that returns the eligible count, the met count and the
' rate through ByRef parameters. It also returns the matching patient-list queries, so the shared
' filter text must stay identical between the count batch and the list queries. All queries are
' built from dtpFromDate, dtpToDate and cmbProvider, so those controls must hold values before any
' measure runs.
Imports System.Data.SqlClient
Imports melralin.solutions.swdbhelper.dbHelper
Imports Melralin.Solutions.globals.swglobals

Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Launches dopu.exe from the application directory with a "command=stat" argument string and
    ''' blocks until it exits. Nothing is read back from the process here; the only outcome seen by
    ''' this method is an exception, which is logged and shown to the user.
    ''' </summary>
    Private Sub GetHealthVaultStats()
        Dim si As New ProcessStartInfo

        Dim sURL As String

        ' The global debug flag switches the platform endpoint passed in the url argument between
        ' the alternate and the regular HealthVault service address.
        If gDebugHealthVault Then
            sURL = "https://platform.healthvault-ppe.com/platform/wildcat.ashx"
        Else
            sURL = "https://platform.healthvault.com/platform/wildcat.ashx"
        End If

        Try
            si.FileName = gApplicationExeDirectory & "dopu.exe"
            ' The patient id, the application id from mu_setup and the endpoint are inserted into
            ' the argument string, and every other field carries a fixed literal. The date range
            ' travels in the to-addr field. The "u" format yields "yyyy-MM-dd HH:mm:ssZ", so
            ' Substring(0, 10) keeps only the date, giving "yyyy-MM-dd~yyyy-MM-dd".
            ' GetHealthVaultId runs a database query while the arguments are being built, so a
            ' failure there also lands in the Catch below.
            si.Arguments = "command=stat dropOffId=""z"" patientid=""" + gnCurrentPatientId.ToString + """ appid=" + GetHealthVaultId() + " url=" + sURL + " question=""z"" answer=""z"" file=""z"" name=""z"" type=9c48a2b8-952c-4f5a-935d-f3292326bf54 pickup= email=email.txt to-addr=" + dtpFromDate.Value.ToString("u").Substring(0, 10) + "~" + dtpToDate.Value.ToString("u").Substring(0, 10) + " to-name=""zzz"" from-addr="""" from-name=""z"" subject=""z"" debug=off"
            ' The process runs without a visible window, and WaitForExit makes the UI thread wait
            ' for it, so the form is unresponsive until the process finishes.
            si.WindowStyle = ProcessWindowStyle.Hidden
            Using oProcess As Process = Process.Start(si)
                oProcess.WaitForExit()
            End Using
        Catch oException As Exception
            ' The full exception text is written to the log file and also shown in a message box;
            ' the method then returns normally, so callers cannot tell that the launch failed.
            LogErrorToFile(oException.ToString)
            MessageBox.Show(oException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reads health_vault_id from mu_setup. The loop keeps overwriting the variable, so with
    ''' several rows the last row read wins. With no rows the variable is never assigned and the
    ''' function returns Nothing, which then concatenates into the argument string as an empty
    ''' value.
    ''' </summary>
    Private Function GetHealthVaultId() As String
        Dim sHealth_Vault_Id As String
        Dim sCommand As String
        Dim cn As SqlDataReader

        sCommand = "Select health_vault_id from mu_setup"
        cn = ExecuteReader(gDBConnection1, CommandType.Text, sCommand)

        Do While cn.Read()
            sHealth_Vault_Id = sNullToEmpty(cn("health_vault_id"))
        Loop

        ' The reader is closed explicitly after the loop. An exception inside Read skips this
        ' line, because there is no Finally here.
        cn.Close()
        Return sHealth_Vault_Id
    End Function
    ''' <summary>
    ''' Column 2 and column 3 get two-line captions built with vbCrLf, and AutoSizeRow(0) grows the
    ''' header row so both lines are visible. The trailing spaces after "Met" only pad the caption
    ''' width.
    ''' </summary>
    Private Sub LoadGridHeader()
        fgMeaningfulUse.Cols(2).Caption = "Performance" & vbCrLf & "Met   "
        fgMeaningfulUse.Cols(3).Caption = "Performance" & vbCrLf & "Rate"

        fgMeaningfulUse.AutoSizeRow(0)
    End Sub
    ''' <summary>
    ''' Rebuilds the measure rows from scratch. Column 0 holds the measure name and column 4 holds
    ''' its target as display text such as "&gt; 80%". The variable named oColumn actually holds a
    ''' grid Row.
    ''' </summary>
    Private Sub LoadGrid()
        Dim oColumn As C1.Win.C1FlexGrid.Row

        ' Removes every row after the header row 0. This keeps repeated calls, such as after a
        ' stage change, from appending duplicate measure lists.
        fgMeaningfulUse.Rows.RemoveRange(1, fgMeaningfulUse.Rows.Count - 1)

        ' Only the exact text "Stage 1" selects the first list; any other cmbStage text, including
        ' an empty one, produces the longer second list. Row positions differ between the two
        ' lists, so code that fills results by row index must match the stage chosen here.
        If cmbStage.Text = "Stage 1" Then
            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Problem List" : oColumn.Item(4) = "> 80%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Medication List" : oColumn.Item(4) = "> 80%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Medication Allergy List" : oColumn.Item(4) = "> 80%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "CPOE" : oColumn.Item(4) = "> 30%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "ePrescribing" : oColumn.Item(4) = "> 40%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Record demographics" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Vitals - all items" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Vitals, height/weight only" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Vitals, blood pressure only" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Record smoking status" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Incorporate lab test results" : oColumn.Item(4) = "> 40%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Patient Reminders" : oColumn.Item(4) = "> 20%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Timely Access" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Timely Access - viewed" : oColumn.Item(4) = "> 5%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Clincal Summaries" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Patient Education" : oColumn.Item(4) = "> 10%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Medication Reconciliation/Referrals In" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Summary of Care/Referrals Out" : oColumn.Item(4) = "> 50%"
        Else
            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "CPOE Medications" : oColumn.Item(4) = "> 60%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "CPOE Radiology" : oColumn.Item(4) = "> 30%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "CPOE Laboratory" : oColumn.Item(4) = "> 30%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "ePrescribing" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Record demographics" : oColumn.Item(4) = "> 80%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Vitals - all items" : oColumn.Item(4) = "> 80%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Vitals, height/weight only" : oColumn.Item(4) = "> 80%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Vitals, blood pressure only" : oColumn.Item(4) = "> 80%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Record smoking status" : oColumn.Item(4) = "> 80%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Incorporate lab test results" : oColumn.Item(4) = "> 55%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Patient Reminders" : oColumn.Item(4) = "> 10%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Timely Access - available" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Timely Access - viewed" : oColumn.Item(4) = "> 5%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Clincal Summaries" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Patient Education" : oColumn.Item(4) = "> 10%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Medication Reconciliation/Referrals In" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Summary of Care/Referrals Out" : oColumn.Item(4) = "> 50%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Summary of Care/Referrals Out Electronically" : oColumn.Item(4) = "> 10%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Secure Electronic Messaging" : oColumn.Item(4) = "> 5%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Imaging" : oColumn.Item(4) = "> 10%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Family Health History" : oColumn.Item(4) = "> 20%"

            oColumn = fgMeaningfulUse.Rows.Add
            oColumn.Item(0) = "Electronic Notes" : oColumn.Item(4) = "> 30%"
        End If
    End Sub
    ''' <summary>
    ''' Computes the problem-list measure for the selected provider. A patient is eligible if they
    ''' have any visit in the date range attributed to the provider. They count as met if one of
    ''' those attributed visits has a phys_exam_diagnosis row or is flagged no_known_problems = 'Y'.
    ''' Eligible, PerformanceMet and PerformanceRate are set from the batch result, and NumeratorSQL
    ''' and DenominatorSQL receive the list queries. The function returns True whether or not the
    ''' query succeeded.
    ''' </summary>
    Private Function MEASURE_ProblemList4(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim sCommand As String
        Dim cn As SqlDataReader

        ' The counts are declared as int, but the division uses the decimal(7,2) temporaries so
        ' that SQL Server does not perform integer division, which would truncate every rate below
        ' 100% to zero.
        sCommand = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        sCommand = sCommand & " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
        sCommand = sCommand & " select @nEligible = count(distinct a.patient_id) "
        sCommand = sCommand & " from visits a, patient b, cases c "
        ' Dates are inserted as literals from ToShortDateString, so their text follows the current
        ' culture's short date format and SQL Server must parse it in that form. BETWEEN includes
        ' both end dates.
        sCommand = sCommand & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        ' A visit is attributed to the provider in three ways. It has a treatment row naming the
        ' provider. It has a treatment row with no treating provider while the case's provider_id
        ' matches. It has no treatment rows at all while the case's provider_id matches. A visit
        ' with treatment rows for other providers only is therefore excluded even if the case
        ' belongs to this provider.
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sCommand = sCommand & "  "
        sCommand = sCommand & "  "
        ' The numerator repeats the eligibility filter exactly, so it always counts a subset of
        ' the eligible patients. count(distinct a.patient_id) counts each patient once no matter
        ' how many qualifying visits they have.
        sCommand = sCommand & " select @nPerformanceMet = count(distinct a.patient_id) "
        sCommand = sCommand & " from visits a, patient b, cases c "
        sCommand = sCommand & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' The diagnosis check is tied to the same visit through visit_id. A patient whose only
        ' diagnosed visits fall outside the range or belong to another provider does not count.
        sCommand = sCommand & " and (exists (select * from phys_exam_diagnosis where visit_id = a.visit_id ) "
        sCommand = sCommand & " or exists (select * from visits where visit_id = a.visit_id and no_known_problems = 'Y' ))"
        sCommand = sCommand & " "
        ' When either count is zero the rate stays at its initialized 0. This also avoids dividing
        ' by zero when no patient is eligible.
        sCommand = sCommand & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sCommand = sCommand & " begin"
        sCommand = sCommand & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' The ratio is rounded to four places before scaling. For example, 2 met of 3 eligible
        ' gives 0.666666, which rounds to 0.6667 and then becomes 66.67 after multiplying by 100.
        sCommand = sCommand & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sCommand = sCommand & " end "
        ' The batch ends with one unnamed three-column row, so the reader below reads the values
        ' by ordinal: 0 is eligible, 1 is met and 2 is rate.
        sCommand = sCommand & " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            cn = ExecuteReader(gDBConnection1, CommandType.Text, sCommand)
            If cn.Read Then
                ' If Read finds no row, the ByRef arguments keep whatever values the caller passed
                ' in.
                Eligible = intNullToEmpty(cn.Item(0))
                PerformanceMet = intNullToEmpty(cn.Item(1))
                PerformanceRate = cn.GetDecimal(2)
            End If
        Catch oException As Exception
            ' Query errors are only shown in a message box. Execution then continues, so the SQL
            ' strings are still built and True is still returned.
            MessageBox.Show(oException.ToString)
        Finally
            ' The Nothing check covers the case where ExecuteReader throws before cn is assigned.
            If cn IsNot Nothing Then cn.Close()
        End Try

        ' The denominator query selects the same patient set that @nEligible counts, adding first
        ' and last names. If the filter text here drifts from the count batch, the listed patients
        ' will no longer match the grid numbers.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
        DenominatorSQL = DenominatorSQL & " from visits a, patient b, cases c "
        DenominatorSQL = DenominatorSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        DenominatorSQL = DenominatorSQL & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        DenominatorSQL = DenominatorSQL & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        DenominatorSQL = DenominatorSQL & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        DenominatorSQL = DenominatorSQL & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' The numerator query mirrors the @nPerformanceMet filter, including the diagnosis or
        ' no-known-problems condition.
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
        NumeratorSQL = NumeratorSQL & " from visits a, patient b, cases c "
        NumeratorSQL = NumeratorSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        NumeratorSQL = NumeratorSQL & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        NumeratorSQL = NumeratorSQL & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        NumeratorSQL = NumeratorSQL & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        NumeratorSQL = NumeratorSQL & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        NumeratorSQL = NumeratorSQL & " and (exists (select * from phys_exam_diagnosis where visit_id = a.visit_id ) "
        NumeratorSQL = NumeratorSQL & " or exists (select * from visits where visit_id = a.visit_id and no_known_problems = 'Y' ))"

        Return True
    End Function

    ''' <summary>
    ''' Computes the medication-list measure with the same eligibility filter, batch shape and
    ''' outputs as MEASURE_ProblemList4. Only the numerator condition differs.
    ''' </summary>
    Private Function MEASURE_MedicationList5(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim sCommand As String
        Dim cn As SqlDataReader

        sCommand = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        sCommand = sCommand & " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
        sCommand = sCommand & " select @nEligible = count(distinct a.patient_id) "
        sCommand = sCommand & " from visits a, patient b, cases c "
        sCommand = sCommand & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sCommand = sCommand & "  "
        sCommand = sCommand & "  "
        sCommand = sCommand & " select @nPerformanceMet = count(distinct a.patient_id) "
        sCommand = sCommand & " from visits a, patient b, cases c "
        sCommand = sCommand & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' Unlike the problem-list check, this test is made at the patient level and not the visit
        ' level. Any medication row for the patient with status 'Active' qualifies, regardless of
        ' when it was recorded or which visit it belongs to.
        sCommand = sCommand & " and exists (select * from patient_medications where patient_id = a.patient_id and status = 'Active' )"
        sCommand = sCommand & " "
        sCommand = sCommand & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sCommand = sCommand & " begin"
        sCommand = sCommand & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' Same rate derivation as the problem-list measure. For example, 40 met of 50 eligible
        ' gives 0.8, which becomes 80.00.
        sCommand = sCommand & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sCommand = sCommand & " end "
        sCommand = sCommand & " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            cn = ExecuteReader(gDBConnection1, CommandType.Text, sCommand)
            If cn.Read Then
                Eligible = intNullToEmpty(cn.Item(0))
                PerformanceMet = intNullToEmpty(cn.Item(1))
                ' GetDecimal reads the rate column directly. The batch initializes
                ' @nPerformanceRate to 0, so the column is not NULL when the batch completes.
                PerformanceRate = cn.GetDecimal(2)
            End If
        Catch oException As Exception
            MessageBox.Show(oException.ToString)
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try

        ' Same denominator as the problem-list measure; this text must stay in step with the count
        ' batch above it.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
        DenominatorSQL = DenominatorSQL & " from visits a, patient b, cases c "
        DenominatorSQL = DenominatorSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        DenominatorSQL = DenominatorSQL & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        DenominatorSQL = DenominatorSQL & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        DenominatorSQL = DenominatorSQL & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        DenominatorSQL = DenominatorSQL & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
        NumeratorSQL = NumeratorSQL & " from visits a, patient b, cases c "
        NumeratorSQL = NumeratorSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        NumeratorSQL = NumeratorSQL & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        NumeratorSQL = NumeratorSQL & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        NumeratorSQL = NumeratorSQL & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        NumeratorSQL = NumeratorSQL & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' The numerator list applies the same 'Active' medication test as the @nPerformanceMet
        ' count, so the listed patients match the met figure.
        NumeratorSQL = NumeratorSQL & " and exists (select * from patient_medications where patient_id = a.patient_id and status = 'Active' )"

        Return True
    End Function
End Class
