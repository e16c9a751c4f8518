' Computes two quality measures, pneumococcal vaccination (CMS127) and fall-risk screening
' (CMS139), for the provider and date range chosen on the form. Each method builds T-SQL as two
' strings: a SELECT ... INTO #population head and a FROM/WHERE body. It hands each population
' query to ExecuteAndStratify together with the measure object and a count variable. The initial
' population feeds the denominator through CopyInitialPopToDenominator. Numerator and exception
' queries repeat the whole initial-population filter and add one extra condition. Each method then
' derives a rounded performance rate, appends the measure to QualityMeasures and records the
' counts with InsertMetric.
Imports melralin.solutions.chirowrite.qrdabuilder
Imports melralin.solutions.chirowrite.qrdabuilder.QDACreator

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Runs two queries, initial population then numerator. Nothing here assigns the exception
    ''' counts, so the rate divides the numerator by the denominator count itself. Returns True
    ''' whenever it completes; an exception raised by a query or by the form controls propagates to
    ''' the caller instead.
    ''' </summary>
    Private Function CMS127_2014() As Boolean

        Dim MeasureTitle As String = "Pneumonia Vaccination Status"
        Dim Cms_number As String = "127"
        ' The numbers are kept as text so the NQF value keeps its leading zeros ("0043") for
        ' InsertMetric, while the measure object below takes the plain integers 127 and 43.
        Dim NQF_Number As String = "0043"
        Dim ipp As Integer
        Dim denexc As Integer
        Dim denexcep As Integer
        Dim rs As SqlClient.SqlDataReader
        Dim numerator As Integer
        Dim denom As Integer
        Dim denexcl As Integer
        Dim reporting_rate As Decimal

        Dim perf_rate As Decimal
        Dim qdaMeasure As New QDACreator.QualityMeasureStats
        qdaMeasure.MeasureTitle = MeasureTitle
        qdaMeasure.CMS_No = 127
        qdaMeasure.NQF_No = 43

        ' Fixed identifier strings stored on the measure object next to its numbers; CMS139 sets
        ' its own pair.
        qdaMeasure.VersionNeutralIdentifier = "59657b9b-01bf-4979-a090-8534da1d0516"
        qdaMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-66a79d4a4a23"

        ' subSelect starts as Nothing, which VB concatenation treats as an empty string, so the
        ' first += yields just the FROM clause.
        Dim subSelect As String

        ' The INTO #population head stays separate from the FROM/WHERE body, and both go to
        ' ExecuteAndStratify as distinct arguments. DISTINCT collapses a patient with several
        ' qualifying visits to one row, since every selected column belongs to the patient.
        Dim strSQL As String = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        ' The comma joins act as inner joins through the WHERE clause, so a visit counts only if
        ' its patient and its case exist, the case matched on both patient_id and case_id.
        subSelect += " from visits, patient, cases, ethnicity "
        ' BETWEEN is inclusive at both ends. The dates are spliced in as ToShortDateString text,
        ' so the server must be able to parse the short date format of the current culture.
        subSelect += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        subSelect += " and visits.patient_id = patient.patient_id "
        subSelect += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        ' *= is the legacy T-SQL left outer join, so a patient with no matching ethnicity row is
        ' still kept, with a null ethnicity description.
        subSelect += " and patient.ethnicity_id *= ethnicity.ethnicity_id "

        ' Age is taken on the day before the period starts: for a period beginning on the first of
        ' a month, GetAge gets the last day of the previous month, and the patient must be at
        ' least 65 on that date.
        subSelect += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 65 "


        'Initial population

        subSelect += " and ( "
        ' A visit qualifies as an encounter when a charge on it carries a CPT code listed under
        ' one of these value sets for cms_id 127.
        subSelect += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 127 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
        ' Alternatively the visit qualifies through its SNOMED visit type. str() turns the number
        ' into right-aligned padded text, and ltrim/rtrim strip the padding so it can match the
        ' code column. Both branches sit inside the parentheses opened above, so either one is
        ' enough.
        subSelect += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 127 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"

        subSelect += " ) "

        ' Provider attribution has three cases. In the first, a daily treatment on the visit names
        ' the selected provider. In the second, some treatment row has no treating provider and
        ' the case belongs to the selected provider. In the third, the visit has no treatment rows
        ' and the case belongs to the selected provider. SelectedValue is placed unquoted, so it
        ' must render as a numeric id, and a Nothing value fails on ToString before any query
        ' runs.
        subSelect += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        subSelect += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        subSelect += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' ipp is the variable handed over for the initial population; the period bounds are passed
        ' again as short date text alongside the SQL.
        ExecuteAndStratify(ObservationPopulationInclusion.InitialPopulation, strSQL, subSelect, qdaMeasure, "Initial Population", 1, _
                        dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, ipp)

        ' No denominator query is built. denom comes from this call on the measure that already
        ' holds the initial population result, and it is the base of the rate below.
        CopyInitialPopToDenominator(qdaMeasure, denom)
        ' The reset is required because the numerator body is rebuilt with +=; without it the new
        ' FROM/WHERE text would be appended after the previous one.
        subSelect = ""

        'Numerator

        strSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        subSelect += " from visits, patient, cases, ethnicity "
        subSelect += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        subSelect += " and visits.patient_id = patient.patient_id "
        subSelect += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        subSelect += " and patient.ethnicity_id *= ethnicity.ethnicity_id "

        subSelect += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 65 "

        ' The vaccine code is checked on the same visits row that must also pass the encounter and
        ' provider filters below. A vaccine recorded on a visit outside the period or under
        ' another provider therefore does not by itself put the patient in the numerator, and the
        ' numerator stays a subset of the initial population.
        subSelect += " and exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(pneumonia_code))) in (select code from codes..cqm_value_sets where cms_id = 127 and value_set_name in ('History of Pneumococcal Vaccine','Pneumococcal Vaccine Administered','Pneumococcal Vaccine')))"

        'Initial population

        subSelect += " and ( "
        subSelect += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 127 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
        subSelect += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 127 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"

        subSelect += " ) "

        subSelect += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        subSelect += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        subSelect += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "


        ' numerator is the variable the rate below divides by the adjusted denominator.
        ExecuteAndStratify(ObservationPopulationInclusion.Numerator, strSQL, subSelect, qdaMeasure, "Numerator Population", 1, _
                        dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, numerator)

        ' The guard avoids a division by zero; when the adjusted denominator is zero or less,
        ' perf_rate keeps its default of 0. Example: numerator 30 and denom 50 give 30 / 50 = 0.6.
        ' VB's / on Integers returns Double, so nothing is truncated, and Math.Round rounds half
        ' to even by default.
        If denom - denexc - denexcep > 0 Then
            perf_rate = Math.Round(numerator / (denom - denexc - denexcep), 2)
        End If


        ' PerformanceRate is replaced with a one-element list, so the measure carries a single
        ' rate.
        qdaMeasure.PerformanceRate = New ArrayList
        qdaMeasure.PerformanceRate.Add(perf_rate)
        ' The measure object is added to the form's QualityMeasures collection, and the same
        ' counts are written through InsertMetric. Both happen only after every query has run.
        Me.QualityMeasures.Add(qdaMeasure)
        InsertMetric(MeasureTitle, Cms_number, NQF_Number, denom, numerator, denexc, denexcl, reporting_rate, perf_rate)
        Return True

    End Function

    ''' <summary>
    ''' Runs three queries: initial population, denominator exceptions, then numerator. Unlike
    ''' CMS127, the rate subtracts the exception count from the denominator. Returns True whenever
    ''' it completes.
    ''' </summary>
    Private Function CMS139_2014() As Boolean

        Dim MeasureTitle As String = "Falls: Screening for future fall risk"
        Dim Cms_number As String = "139"
        Dim NQF_Number As String = "0101"
        Dim ipp As Integer
        Dim denexc As Integer
        Dim denexcep As Integer
        Dim rs As SqlClient.SqlDataReader
        Dim numerator As Integer
        Dim denom As Integer
        Dim denexcl As Integer
        Dim reporting_rate As Decimal

        Dim perf_rate As Decimal
        Dim qdaMeasure As New QDACreator.QualityMeasureStats
        qdaMeasure.MeasureTitle = MeasureTitle
        qdaMeasure.CMS_No = 139
        qdaMeasure.NQF_No = 101

        qdaMeasure.VersionNeutralIdentifier = "bc5b4a57-b964-4399-9d40-667c896f31ea"
        qdaMeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-62684f542b66"

        Dim subSelect As String = ""
        Dim strSQL As String = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        subSelect += " from visits, patient, cases, ethnicity "
        subSelect += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        subSelect += " and visits.patient_id = patient.patient_id "
        subSelect += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        subSelect += " and patient.ethnicity_id *= ethnicity.ethnicity_id "

        subSelect += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 65 "

        'Initial population

        subSelect += " and ( "
        ' This encounter list is wider than CMS127's, adding nursing facility, long-term
        ' residential care and individual counseling value sets, all looked up under cms_id 139.
        subSelect += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 139 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up','Nursing Facility Visit','Care Services in Long-Term Residential Facility','Preventive Care Services-Individual Counseling'))))"
        subSelect += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 139 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up','Nursing Facility Visit','Care Services in Long-Term Residential Facility','Preventive Care Services-Individual Counseling'))))"

        subSelect += " ) "

        'You are the treating provider
        '... OR no information entered as to who the treating provider was

        subSelect += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        ' Same three-way provider rule as CMS127, with the selected provider id spliced in
        ' unquoted.
        subSelect += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        subSelect += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ExecuteAndStratify(ObservationPopulationInclusion.InitialPopulation, strSQL, subSelect, qdaMeasure, "Initial Population", 1, _
                        dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, ipp)


        ' The exception body restarts from empty and repeats every initial-population filter, so
        ' an exception patient must also be in the initial population.
        subSelect = ""
        strSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        subSelect += " from visits, patient, cases, ethnicity "
        subSelect += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        subSelect += " and visits.patient_id = patient.patient_id "
        subSelect += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        subSelect += " and patient.ethnicity_id *= ethnicity.ethnicity_id "

        subSelect += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 65 "

        'Initial population

        subSelect += " and ( "
        subSelect += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 139 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up','Nursing Facility Visit','Care Services in Long-Term Residential Facility','Preventive Care Services-Individual Counseling'))))"
        subSelect += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 139 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up','Nursing Facility Visit','Care Services in Long-Term Residential Facility','Preventive Care Services-Individual Counseling'))))"

        subSelect += " ) "

        subSelect += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        subSelect += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        subSelect += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        'Medical or other reason/s documented for why patient was screened for future fall risk with a Functional Status Assessment
        '  OR
        'Medical or other reason/s documented for why patient did not have a Functional Status Assessment to assess fall risk


        subSelect += " and ((exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and fall_exception_code in (select code from codes..cqm_value_sets where cms_id = 139 and value_set_name in ('Medical Reason')) and fall_exception_code != 160685001)) "
        ' The first branch takes any Medical Reason code except 160685001. That code counts only
        ' when its bed-bound interval overlaps the period: the interval starts on or before the
        ' end date and has no end or ends on or after the start date. Example: bed-bound from
        ' before the period with no end date counts, while one that ended the day before the start
        ' date does not.
        subSelect += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and fall_exception_code = 160685001 and bed_bound_start_dt <= '" & dtpToDate.Value.ToShortDateString & "' and (bed_bound_end_dt is null or bed_bound_end_dt >= '" & dtpFromDate.Value.ToShortDateString & "'))))"

        ' The exception count lands in denexc, which the rate subtracts from the denominator.
        ExecuteAndStratify(ObservationPopulationInclusion.Denominator_Exceptions, strSQL, subSelect, qdaMeasure, "Denominator Exceptions", 1, _
                        dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, denexc)


        ' denom is filled only here, after the exception query has run; the rate below reads it.
        CopyInitialPopToDenominator(qdaMeasure, denom)
        subSelect = ""
        strSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        subSelect += " from visits, patient, cases, ethnicity "
        subSelect += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        subSelect += " and visits.patient_id = patient.patient_id "
        subSelect += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        subSelect += " and patient.ethnicity_id *= ethnicity.ethnicity_id "

        subSelect += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 65 "

        ' Screening is a 'Y' flag on a visit in the period that must also pass the encounter and
        ' provider filters below.
        subSelect += " and exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and fall_assessment_today = 'Y') "

        'Initial population

        subSelect += " and ( "
        subSelect += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 139 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up','Nursing Facility Visit','Care Services in Long-Term Residential Facility','Preventive Care Services-Individual Counseling'))))"
        subSelect += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 139 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up','Nursing Facility Visit','Care Services in Long-Term Residential Facility','Preventive Care Services-Individual Counseling'))))"

        subSelect += " ) "

        subSelect += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        subSelect += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        subSelect += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "


        'Numerator

        ExecuteAndStratify(ObservationPopulationInclusion.Numerator, strSQL, subSelect, qdaMeasure, "Numerator Population", 1, _
                        dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, numerator)

        ' Example: denom 100, denexc 20 and numerator 40 give 40 / (100 - 20) = 0.5. A patient
        ' found in both the numerator and the exceptions stays in the numerator count.
        If denom - denexc - denexcep > 0 Then
            perf_rate = Math.Round(numerator / (denom - denexc - denexcep), 2)
        End If


        ' As in CMS127, the measure carries a single rate in a one-element list.
        qdaMeasure.PerformanceRate = New ArrayList
        qdaMeasure.PerformanceRate.Add(perf_rate)
        Me.QualityMeasures.Add(qdaMeasure)
        ' The counts go to InsertMetric in the same order as in CMS127, with this measure's
        ' exception count passed as denexc.
        InsertMetric(MeasureTitle, Cms_number, NQF_Number, denom, numerator, denexc, denexcl, reporting_rate, perf_rate)
        Return True

    End Function

End Class
