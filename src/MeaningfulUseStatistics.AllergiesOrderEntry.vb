' Computes three order-entry and allergy statistics for the provider chosen in cmbProvider over
' the dtpFromDate to dtpToDate range. Each MEASURE function builds one T-SQL batch that counts
' eligible and performance-met items and derives a percentage. It runs the batch through
' ExecuteReader on gDBConnection1 and hands the three values back through ByRef arguments. It also
' hands back two detail queries, one listing the denominator rows and one the numerator rows, so
' callers can run them later to show the patients behind each count.
Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient


Imports Melralin.Solutions.swDBHelper.dbHelper
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.patient.Patient
Imports Melralin.Solutions.chirowrite.ChiroIntakeHelpers


Imports Newtonsoft.Json



Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Medication-allergy measure: eligible patients are those with a visit in range attributed to
    ''' the selected provider, and met patients are the subset that also have an active row in
    ''' patient_medication_allergy. Counts use distinct patient_id, so a patient with five visits
    ''' counts once.
    ''' </summary>
    Private Function MEASURE_MedicationAllergyList6(ByRef Eligible As Int32, ByRef PerformanceMet As Int32, ByRef PerformanceRate As Decimal _
                                                      , ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim drPtList As SqlDataReader = Nothing
        ' @nTmpEligible and @nTmpPerformanceMet exist as decimals so the rate division below is
        ' not done in integer arithmetic. With int operands, 3 / 4 would give 0 instead of 0.75.
        Dim SQL As String = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        ' Seeding with zero keeps the final select from returning NULL. It also keeps the rate at
        ' 0 when the guard further down skips the calculation.
        SQL &= " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
        SQL &= " select @nEligible = count(distinct a.patient_id) "
        SQL &= " from visits a, patient b, cases c "
        SQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        SQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        ' Attributes a visit to the provider in one of three ways. A treatment row for the visit
        ' may name the provider as treating_provider_id. A treatment row may exist with a null
        ' treating provider while the case's provider_id matches. The visit may have no treatment
        ' rows at all while the case's provider_id matches.
        SQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        SQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        SQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        SQL &= "  "
        SQL &= "  "
        SQL &= " select @nPerformanceMet = count(distinct a.patient_id) "
        SQL &= " from visits a, patient b, cases c "
        SQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        SQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        SQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        SQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        SQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' The only difference from the eligible count: the patient must also have at least one
        ' allergy row whose status is 'Active'.
        SQL &= " and exists (select * from patient_medication_allergy where patient_id = a.patient_id and status = 'Active' )"
        SQL &= " "
        ' Skips the division when either count is zero, which avoids divide-by-zero when nobody is
        ' eligible. In that case the rate stays at its seeded 0.
        SQL &= " if @nEligible > 0 and @nPerformanceMet > 0 "
        SQL &= " begin"
        SQL &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' Worked example: 6 met of 8 eligible gives 6.00 / 8.00 = 0.75, rounded to four places
        ' then times 100 = 75.00. For 2 of 3, 0.6667 times 100 becomes 66.67 in the decimal(7,2)
        ' variable.
        SQL &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        SQL &= " end "
        ' The batch returns exactly one row whose three columns are read by position below, so the
        ' column order here must match the reader indexes.
        SQL &= " select @nEligible, @nPerformanceMet, @nPerformanceRate"
        Try
            drPtList = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
            ' If Read returns False, the ByRef counts and rate keep whatever values the caller
            ' passed in.
            If drPtList.Read Then
                Eligible = intNullToEmpty(drPtList.Item(0))
                PerformanceMet = intNullToEmpty(drPtList.Item(1))
                ' GetDecimal is used without a null check because the rate variable is seeded to 0
                ' and is never set to NULL by the batch.
                PerformanceRate = drPtList.GetDecimal(2)
            End If
        Catch ex As Exception
            ' Any failure is shown to the user and swallowed. The function still goes on to build
            ' the detail queries and returns True.
            MessageBox.Show(ex.ToString)
        Finally
            ' Closes the reader on both success and failure, which releases it before the detail
            ' strings are built.
            If drPtList IsNot Nothing Then drPtList.Close()
        End Try

        ' Repeats the eligible filter verbatim, with distinct names and id. The listed rows should
        ' therefore correspond one-to-one with the patients counted in Eligible; editing one
        ' filter without the other makes the list and the count disagree.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
        DenominatorSQL &= " from visits a, patient b, cases c "
        DenominatorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        DenominatorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        DenominatorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        DenominatorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        DenominatorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' Same as the denominator list plus the active-allergy condition, mirroring the
        ' PerformanceMet count.
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
        NumeratorSQL &= " from visits a, patient b, cases c "
        NumeratorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        NumeratorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        NumeratorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        NumeratorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        NumeratorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        NumeratorSQL &= " and exists (select * from patient_medication_allergy where patient_id = a.patient_id and status = 'Active' )"

        ' Every path returns True, so callers cannot use the result to detect a failed query.
        Return True
    End Function
    ''' <summary>
    ''' Prescription measure with two calculation modes selected by CPOEMedsStage1OriginalCalc. Both
    ''' modes produce the same three outputs and two detail queries. They differ in what is counted:
    ''' distinct patients with visits, or individual prescription rows.
    ''' </summary>
    Private Function MEASURE_UseCPOEMeds7(ByRef Eligible As Int32, ByRef PerformanceMet As Int32, ByRef PerformanceRate As Decimal _
                                                      , ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim drPtList As SqlDataReader = Nothing
        Dim SQL As String = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        SQL &= " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
        ' In this mode eligibility is patient-based. A patient needs a visit in range attributed
        ' to the provider and a prescription whose provider matches the selected provider's
        ' rcopia_user_id.
        If CPOEMedsStage1OriginalCalc Then
            SQL &= " select @nEligible = count(distinct a.patient_id) "
            SQL &= " from visits a, patient b, cases c, patient_prescriptions d, providers e "
            SQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
            SQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
            ' Links prescriptions to the provider through the providers table:
            ' patient_prescriptions.provider holds an rcopia_user_id, which is matched to
            ' providers.provider_id.
            SQL &= " and a.patient_id = d.patient_id and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
            ' Inside each exists subquery the alias d names phys_exam_daily_treatments, hiding the
            ' outer d that names patient_prescriptions.
            SQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
            SQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
            SQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
            ' Patients with an active 'No Known Medications' entry are left out of the count.
            SQL &= " and not exists (select * from patient_medications m where a.patient_id = m.patient_id and medication = 'No Known Medications' and status = 'Active') "
            SQL &= "  "
            SQL &= " select @nPerformanceMet = count(distinct a.patient_id) "
            SQL &= " from visits a, patient b, cases c, patient_prescriptions d, providers e "
            SQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
            SQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
            ' A prescription counts as performed only when completion_action is non-empty. Rows
            ' where it is NULL also fail the != comparison, so they are excluded as well.
            SQL &= " and d.completion_action != '' "
            SQL &= " and a.patient_id = d.patient_id and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
            SQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
            SQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
            SQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
            SQL &= " and not exists (select * from patient_medications m where a.patient_id = m.patient_id and medication = 'No Known Medications' and status = 'Active') "

            ' For the Denominator SQL use the same "Eligible" logic as the Numerator SQL
            DenominatorSQL = " select distinct b.first_name, b.last_name, b.patient_id "
            DenominatorSQL &= " from visits a, patient b, cases c, patient_prescriptions d, providers e "
            DenominatorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
            DenominatorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
            DenominatorSQL &= " and a.patient_id = d.patient_id and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
            DenominatorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
            DenominatorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
            DenominatorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
            DenominatorSQL &= " and not exists (select * from patient_medications m where a.patient_id = m.patient_id and medication = 'No Known Medications' and status = 'Active') "

            ' Mirrors the PerformanceMet query above, including the completion_action test, so the
            ' listed patients match the met count.
            NumeratorSQL = " select distinct b.first_name, b.last_name, b.patient_id "
            NumeratorSQL &= " from visits a, patient b, cases c, patient_prescriptions d, providers e "
            NumeratorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
            NumeratorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
            NumeratorSQL &= " and d.completion_action != '' "
            NumeratorSQL &= " and a.patient_id = d.patient_id and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
            NumeratorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
            NumeratorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
            NumeratorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
            NumeratorSQL &= " and not exists (select * from patient_medications m where a.patient_id = m.patient_id and medication = 'No Known Medications' and status = 'Active') "

        Else
            ' In this mode count has no distinct, so each prescription row counts. A patient with
            ' three prescriptions in range adds 3 to Eligible.
            SQL &= " select @nEligible = count(a.patient_id) "
            SQL &= " from patient a, patient_prescriptions b, providers c "
            ' Appending ' 23:59' to the To date lets prescriptions created during that final day,
            ' up to 23:59, fall inside the between range.
            SQL &= " where b.created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
            SQL &= " and a.patient_id = b.patient_id  "
            SQL &= " and b.provider = c.rcopia_user_id and c.provider_id = " & cmbProvider.SelectedValue.ToString
            SQL &= "  "
            SQL &= "  "
            ' The met count uses the same row-level filters plus the non-empty completion_action
            ' test, so PerformanceMet can never exceed Eligible.
            SQL &= " select @nPerformanceMet = count(a.patient_id) "
            SQL &= " from patient a, patient_prescriptions b, providers c "
            SQL &= " where b.created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
            SQL &= " and a.patient_id = b.patient_id  "
            SQL &= " and b.completion_action != '' "
            SQL &= " and b.provider = c.rcopia_user_id and c.provider_id = " & cmbProvider.SelectedValue.ToString
            ' These lists have no distinct, giving one row per prescription so their row counts
            ' line up with the row-based counts above.
            DenominatorSQL = " select a.first_name, a.last_name, a.patient_id "
            DenominatorSQL &= " from patient a, patient_prescriptions b, providers c "
            DenominatorSQL &= " where b.created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
            DenominatorSQL &= " and a.patient_id = b.patient_id  "
            DenominatorSQL &= " and b.provider = c.rcopia_user_id and c.provider_id = " & cmbProvider.SelectedValue.ToString
            NumeratorSQL = " select a.first_name, a.last_name, a.patient_id "
            NumeratorSQL &= " from patient a, patient_prescriptions b, providers c "
            NumeratorSQL &= " where b.created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
            NumeratorSQL &= " and a.patient_id = b.patient_id  "
            NumeratorSQL &= " and b.completion_action != '' "
            NumeratorSQL &= " and b.provider = c.rcopia_user_id and c.provider_id = " & cmbProvider.SelectedValue.ToString

        End If
        SQL &= " "
        ' The same divide-by-zero guard and percentage calculation are appended after whichever
        ' branch ran, so both modes share the rounding shown in the allergy measure.
        SQL &= " if @nEligible > 0 and @nPerformanceMet > 0 "
        SQL &= " begin"
        SQL &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        SQL &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        SQL &= " end "
        SQL &= " select @nEligible, @nPerformanceMet, @nPerformanceRate"
        ' Both branches fill DenominatorSQL and NumeratorSQL before this point, so the detail
        ' strings are set even if this query fails.
        Try
            drPtList = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
            If drPtList.Read Then
                Eligible = intNullToEmpty(drPtList.Item(0))
                PerformanceMet = intNullToEmpty(drPtList.Item(1))
                PerformanceRate = drPtList.GetDecimal(2)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If drPtList IsNot Nothing Then drPtList.Close()
        End Try

        ' Returns True regardless of the outcome of the query.
        Return True
    End Function
    ''' <summary>
    ''' Lab-order measure: counts lab orders, not patients, created in range where
    ''' patient_orders.provider_id is the selected provider. An order is met when its status is
    ''' 'Completed'. Unlike the other measures, visits and the treatment-based provider attribution
    ''' play no part here.
    ''' </summary>
    Private Function MEASURE_UseCPOELab7(ByRef Eligible As Int32, ByRef PerformanceMet As Int32, ByRef PerformanceRate As Decimal _
                                                      , ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim drPtList As SqlDataReader = Nothing
        Dim SQL As String = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        SQL &= " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
        ' Counts order rows, so a patient with two lab orders adds 2 to Eligible.
        SQL &= " select @nEligible = count(a.patient_id) "
        SQL &= " from patient a, patient_orders b "
        ' The ' 23:59' suffix extends the upper bound so orders created on the To date are
        ' included.
        SQL &= " where b.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        SQL &= " and a.patient_id = b.patient_id "
        SQL &= " and order_type = 'lab' "
        SQL &= " and b.provider_id = " & cmbProvider.SelectedValue.ToString
        SQL &= "  "
        SQL &= "  "
        SQL &= " select @nPerformanceMet = count(a.patient_id) "
        SQL &= " from patient a, patient_orders b "
        SQL &= " where b.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        SQL &= " and a.patient_id = b.patient_id "
        ' Only the exact status value 'Completed' counts toward the numerator; any other status
        ' leaves the order in the denominator only.
        SQL &= " and order_type = 'lab' and b.status = 'Completed' "
        SQL &= " and b.provider_id = " & cmbProvider.SelectedValue.ToString
        SQL &= " "
        ' For example, 4 completed of 5 lab orders gives 0.8 and a rate of 80.00. With no lab
        ' orders, all three values stay 0.
        SQL &= " if @nEligible > 0 and @nPerformanceMet > 0 "
        SQL &= " begin"
        SQL &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        SQL &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        SQL &= " end "
        SQL &= " select @nEligible, @nPerformanceMet, @nPerformanceRate"
        ' The result row is read exactly as in the other two measures, and any error is reported
        ' in a message box and then ignored.
        Try
            drPtList = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
            If drPtList.Read Then
                Eligible = intNullToEmpty(drPtList.Item(0))
                PerformanceMet = intNullToEmpty(drPtList.Item(1))
                PerformanceRate = drPtList.GetDecimal(2)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If drPtList IsNot Nothing Then drPtList.Close()
        End Try


        ' The detail list includes the order id and status so each row can be tied to one counted
        ' order. Ordering by patient groups a patient's orders together.
        DenominatorSQL = " select first_name, last_name, a.patient_id, order_type, patient_order_id, b.status "
        DenominatorSQL &= " from patient a, patient_orders b "
        DenominatorSQL &= " where b.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        DenominatorSQL &= " and a.patient_id = b.patient_id "
        DenominatorSQL &= " and order_type = 'lab' "
        DenominatorSQL &= " and b.provider_id = " & cmbProvider.SelectedValue.ToString & " order by a.patient_id "

        ' Same columns and ordering as the denominator list, restricted to completed lab orders to
        ' match PerformanceMet.
        NumeratorSQL = " select first_name, last_name, a.patient_id, order_type, patient_order_id, b.status "
        NumeratorSQL &= " from patient a, patient_orders b "
        NumeratorSQL &= " where b.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        NumeratorSQL &= " and a.patient_id = b.patient_id "
        NumeratorSQL &= " and order_type = 'lab' and b.status = 'Completed' "
        NumeratorSQL &= " and b.provider_id = " & cmbProvider.SelectedValue.ToString & " order by a.patient_id "

        ' Like the other measures, this one reports success regardless of whether the count query
        ' ran.
        Return True
    End Function

End Class
