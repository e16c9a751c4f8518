' Works out two quality measures, CMS50 and CMS68, for the provider chosen in cmbProvider over the
' dtpFromDate to dtpToDate range. Each function fills a QualityMeasureStats object, builds SQL in
' two pieces (a select-into head and a from/where tail), and passes them to ExecuteAndStratify
' once per population; the variable passed last to each run is the one later read as that
' population's count. The initial population run must come before CopyInitialPopToDenominator,
' which derives the denominator from it. Every count must be in hand before the performance rate
' is computed and the result is added to QualityMeasures and passed to InsertMetric. CMS50 counts
' distinct patients into #population, while CMS68 counts visits into #visit_population.
Imports melralin.solutions.chirowrite.qrdabuilder

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Windows Form Designer generated code "

#End Region

       ''' <summary>
       ''' Patient-based measure with two runs. The initial population is patients who have a coded
       ''' visit in range attributed to the provider and a referral started in range. The numerator
       ''' is the same, except the referral must also show a communication code and a received date
       ''' in range. Exclusions and Exceptions are never assigned here and stay 0, and the function
       ''' returns True on every path that reaches its end.
       ''' </summary>
       Private Function CMS50_2014() As Boolean
           Dim Measure As String = "Closing the referral loop: receipt of specialist report"
           Dim MeasureNumber As String = "50"
           Dim ConversionFactor As String = "N/A"
           Dim InitialPopulation As Integer
           Dim numerator As Integer
           Dim Exclusions As Integer
           Dim Exceptions As Integer
           ' PerformanceRateVariable and DaysDec are never assigned in either function, so
           ' InsertMetric always receives 0 for them.
           Dim PerformanceRateVariable As Integer
           Dim PerformanceRate As Decimal
           Dim DaysDec As Decimal
           Dim qmeasure As melralin.solutions.chirowrite.qrdabuilder.QDACreator.QualityMeasureStats
           Dim Criteria As String = ""
           Dim PopulationQuery As String
           qmeasure = New qrdabuilder.QDACreator.QualityMeasureStats
           qmeasure.MeasureTitle = Measure
           qmeasure.CMS_No = 50
           ' CMS50 sets NQF_No to 0 and uses a ConversionFactor of "N/A", whereas CMS68 sets both
           ' to 419.
           qmeasure.NQF_No = 0
           qmeasure.VersionNeutralIdentifier = "f58fc0d6-edf5-416a-8d29-79afbfd24dea"
           qmeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-7aa509de6258"

           ' distinct collapses a patient with several qualifying visits into one row. Sex, race
           ' and ethnicity are selected alongside patient_id so each row in #population carries
           ' them.
           PopulationQuery = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
           Criteria += " from visits, patient, cases, ethnicity "
           ' The dates go into the SQL as ToShortDateString text, and between includes both end
           ' dates.
           Criteria += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
           Criteria += " and visits.patient_id = patient.patient_id "
           Criteria += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
           ' *= is the old T-SQL left outer join form, so a patient with no matching ethnicity row
           ' is still kept, with a null ethnicity.
           Criteria += " and patient.ethnicity_id *= ethnicity.ethnicity_id "

           ' The referral is matched by patient, not by visit. One referral row with a start_dt in
           ' range and a non-null referral_code is enough for every qualifying visit of that
           ' patient.
           Criteria += " and exists (select * from patient_care_additional where patient_id = visits.patient_id and care_type = 'REFERRAL' and start_dt between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & _
               dtpToDate.Value.ToShortDateString() & "' and referral_code is not null) "

           ' The visit qualifies by either route: a charge whose CPT code is in the listed value
           ' sets, or a quality-measure row whose snomed_visit_type_id is. str() right-justifies
           ' the number in padded text, so ltrim/rtrim are needed before it can equal a code in
           ' the list.
           Criteria += " and ( "
           Criteria += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id "
           Criteria += "and cpt_code in (select code from codes..cqm_value_sets where cms_id = 50 and value_set_name in ('Office Visit','Face-to-Face Interaction','Preventive Care- Initial Office Visit, 0 to 17','Preventive Care - Established Office Visit, 0 to 17','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
           Criteria += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 50 and value_set_name in ('Office Visit','Face-to-Face Interaction','Preventive Care- Initial Office Visit, 0 to 17','Preventive Care - Established Office Visit, 0 to 17','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
           Criteria += " ) "
           ' Attribution has three branches. A treatment row names the provider. Or a treatment
           ' row has a null treating provider and the case provider is the selected one. Or the
           ' visit has no treatment rows and the case provider matches. A visit whose treatment
           ' rows all name another provider never qualifies.
           Criteria += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))" & _
           " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
           " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "

           ' False is passed for this patient-based measure. CMS68, which counts visits, passes
           ' True in the same position.
           Call ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.InitialPopulation, PopulationQuery, Criteria, qmeasure, "Initial Population", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, InitialPopulation)

           Dim Denominator As Integer
           ' The denominator is not queried separately; it is taken from the initial population
           ' just counted, so it must follow that run.
           Call CopyInitialPopToDenominator(qmeasure, Denominator)

           ' The numerator tail is rebuilt from scratch and must repeat every initial-population
           ' clause. Otherwise the numerator could contain patients who are outside the
           ' denominator.
           Criteria = ""
           PopulationQuery = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
           Criteria += " from visits, patient, cases, ethnicity "
           Criteria += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
           Criteria += " and visits.patient_id = patient.patient_id "
           Criteria += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
           Criteria += " and patient.ethnicity_id *= ethnicity.ethnicity_id "

           ' All conditions sit in one exists clause, so a single referral row must satisfy them
           ' all. A patient with one referral started in range and a different one received in
           ' range does not count.
           Criteria += " and exists (select * from patient_care_additional where patient_id = visits.patient_id and care_type = 'REFERRAL' and start_dt between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & _
               dtpToDate.Value.ToShortDateString() & "' and referral_code is not null and referral_communication_code is not null " & _
               "and referral_received_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "') "

           Criteria += " and ( "
           Criteria += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id "
           Criteria += "and cpt_code in (select code from codes..cqm_value_sets where cms_id = 50 and value_set_name in ('Office Visit','Face-to-Face Interaction','Preventive Care- Initial Office Visit, 0 to 17','Preventive Care - Established Office Visit, 0 to 17','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
           Criteria += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 50 and value_set_name in ('Office Visit','Face-to-Face Interaction','Preventive Care- Initial Office Visit, 0 to 17','Preventive Care - Established Office Visit, 0 to 17','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
           Criteria += " ) "
           Criteria += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))" & _
           " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
           " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "

           ' The numerator count lands in numerator, which the rate below divides.
           Call ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.Numerator, PopulationQuery, Criteria, qmeasure, "Numerator Population", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, numerator)

           ' With Exclusions and Exceptions both 0, the rate is numerator / Denominator. For
           ' example, 30 of 40 gives 0.75, and 2 of 3 rounds to 0.67. When the denominator is 0,
           ' PerformanceRate keeps its default of 0.
           If Denominator - Exclusions - Exceptions > 0 Then
               PerformanceRate = Math.Round(numerator / (Denominator - Exclusions - Exceptions), 2)
           End If

           ' A new ArrayList holding just the one rate replaces whatever PerformanceRate held
           ' before.
           qmeasure.PerformanceRate = New System.Collections.ArrayList
           qmeasure.PerformanceRate.Add(PerformanceRate)
           QualityMeasures.Add(qmeasure)

           ' Exclusions (0) fills the slot that CMS68 fills with its Exceptions count.
           Call InsertMetric(Measure, MeasureNumber, ConversionFactor, Denominator, numerator, Exclusions, PerformanceRateVariable, DaysDec, PerformanceRate)

           Return True
       End Function

       ''' <summary>
       ''' Visit-based measure with three runs. The initial population is visits in range by
       ''' patients aged 18 or more, coded from the 'Medications Encounter Code Set' and attributed
       ''' to the provider. The exception run adds a reason-not-done code without the
       ''' documented-medications code. The numerator adds the documented-medications code.
       ''' Exclusions stays 0.
       ''' </summary>
       Private Function CMS68_2014() As Boolean
           Dim Measure As String = "Documentation of current medications"
           Dim MeasureNumber As String = "68"
           ' The ConversionFactor text matches the NQF_No set below.
           Dim ConversionFactor As String = "419"
           Dim InitialPopulation As Integer
           Dim numerator As Integer
           Dim Exclusions As Integer
           Dim Exceptions As Integer
           Dim PerformanceRateVariable As Integer
           Dim PerformanceRate As Decimal
           Dim DaysDec As Decimal
           Dim qmeasure As melralin.solutions.chirowrite.qrdabuilder.QDACreator.QualityMeasureStats
           Dim Criteria As String = ""
           Dim PopulationQuery As String
           qmeasure = New qrdabuilder.QDACreator.QualityMeasureStats
           qmeasure.MeasureTitle = Measure
           qmeasure.CMS_No = 68
           qmeasure.NQF_No = 419
           qmeasure.VersionNeutralIdentifier = "9a032d9c-3d9b-11e1-8634-00237d5bf174"
           qmeasure.VersionSpecificIdentifier = "40280381-3e93-d1af-013e-a36090b72cc8"

           ' Only visit_id is selected, so one patient with several qualifying visits contributes
           ' several rows.
           PopulationQuery = " select visit_id into #visit_population"
           Criteria += " from visits, patient, cases "
           Criteria += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
           Criteria += " and visits.patient_id = patient.patient_id "
           Criteria += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
           ' Age is checked with dbo.GetAge against the day before the period start, and the
           ' patient must be at least 18 by that measure. The same clause is repeated in each of
           ' the three tails.
           Criteria += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "
           Criteria += " and ( "
           Criteria += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id "
           ' Unlike CMS50, a single value set decides both the CPT route and the SNOMED visit-type
           ' route.
           Criteria += "and cpt_code in (select code from codes..cqm_value_sets where cms_id = 68 and value_set_name in ('Medications Encounter Code Set'))))"

           Criteria += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 68 and value_set_name in ('Medications Encounter Code Set'))))"
           Criteria += " ) "

           Criteria += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))" & _
           " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
           " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "

           ' True is passed here, in the position where the patient-based CMS50 passes False.
           Call ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.InitialPopulation, PopulationQuery, Criteria, qmeasure, "Initial Population", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, True, InitialPopulation)


           ' The exception tail starts as a copy of the initial-population tail, so exception
           ' visits are a subset of the initial population.
           Criteria = ""
           PopulationQuery = " select visit_id into #visit_population"
           Criteria += " from visits, patient, cases "
           Criteria += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
           Criteria += " and visits.patient_id = patient.patient_id "
           Criteria += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
           Criteria += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "

           Criteria += " and ( "
           Criteria += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id "
           Criteria += "and cpt_code in (select code from codes..cqm_value_sets where cms_id = 68 and value_set_name in ('Medications Encounter Code Set'))))"

           Criteria += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 68 and value_set_name in ('Medications Encounter Code Set'))))"
           Criteria += " ) "

           Criteria += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))" & _
           " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
           " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "

           ' Only visits carrying an exception code from the 'Medical or Other reason not done'
           ' set, and not already meeting the numerator, are counted here.
           Criteria += " and exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and med_exception_code in (select code from codes..cqm_value_sets where cms_id = 68 and value_set_name in ('Medical or Other reason not done'))) "
           ' The code literal here must stay identical to the one in the numerator clause. Then
           ' the numerator and exception sets cannot overlap, and no visit is both counted and
           ' subtracted.
           Criteria += " and not exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and documented_medications = '428191000124101') "

           ' This run must come before the rate is worked out, because Exceptions is filled by
           ' it.
           Call ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.DenominatorException, PopulationQuery, Criteria, qmeasure, "Denominator Exception", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, True, Exceptions)

           Dim Denominator As Integer
           ' This copy follows the initial population run, so the denominator equals the initial
           ' population. Exceptions are subtracted only when the rate is worked out.
           Call CopyInitialPopToDenominator(qmeasure, Denominator)


           ' The numerator tail again repeats the initial-population clauses but has no exception
           ' clause. A visit with the documented code counts here even if it also carries an
           ' exception code.
           Criteria = ""
           PopulationQuery = " select visit_id into #visit_population"
           Criteria += " from visits, patient, cases "
           Criteria += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
           Criteria += " and visits.patient_id = patient.patient_id "
           Criteria += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
           Criteria += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "

           Criteria += " and ( "
           Criteria += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id "
           Criteria += "and cpt_code in (select code from codes..cqm_value_sets where cms_id = 68 and value_set_name in ('Medications Encounter Code Set'))))"

           Criteria += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 68 and value_set_name in ('Medications Encounter Code Set'))))"
           Criteria += " ) "

           Criteria += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))" & _
           " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
           " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "

           ' This literal must match the one in the exception step's not exists clause.
           Criteria += " and exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and documented_medications = '428191000124101') "

           ' The numerator run is the last of the three and fills numerator.
           Call ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.Numerator, PopulationQuery, Criteria, qmeasure, "Numerator Population", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, True, numerator)

           ' Exceptions holds the count from the exception step and Exclusions stays 0. For
           ' example, a denominator of 50 with 5 exceptions and a numerator of 36 gives 36 / 45 =
           ' 0.8.
           If Denominator - Exclusions - Exceptions > 0 Then
               ' Math.Round works on the Double result of integer / and keeps two places. For
               ' example, 37 / 45 = 0.8222 becomes 0.82 before it is stored as a Decimal.
               PerformanceRate = Math.Round(numerator / (Denominator - Exclusions - Exceptions), 2)
           End If

           ' The single rate replaces any earlier list, as in CMS50.
           qmeasure.PerformanceRate = New System.Collections.ArrayList
           qmeasure.PerformanceRate.Add(PerformanceRate)
           QualityMeasures.Add(qmeasure)

           ' Exceptions is passed in the position where CMS50 passes Exclusions, so the stored
           ' metric carries the exception count there.
           Call InsertMetric(Measure, MeasureNumber, ConversionFactor, Denominator, numerator, Exceptions, PerformanceRateVariable, DaysDec, PerformanceRate)

           Return True
       End Function

   End Class
