' Builds one quality-measure record about tobacco use for the provider and date range chosen on
' the form. It runs three SQL population queries that share the same adult-age, qualifying-visit
' and provider filters. The second query adds exception criteria. The third adds tobacco-user and
' cessation-intervention criteria. Each query goes to ExecuteAndStratify with its population kind,
' and the counts it reports feed a rounded performance rate. The finished record is appended to
' QualityMeasures and also written through InsertMetric.
Imports Melralin.SchedulerShared
Imports Melralin.ChiroWrite.XAPI
Imports System.Data.SqlClient

Partial Public Class QualityReporting
    Inherits Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' The run order is initial population, then the exclusion query, then the denominator copy,
    ''' then the numerator query, then the rate. The rate reads denomPop, exclusionPop and
    ''' numeratorPop, so each must be filled before the division. The function returns True on every
    ''' path that reaches its end.
    ''' </summary>
    Private Function CMS138_2014() As Boolean
        ' The title, NQF and CMS strings are passed to InsertMetric at the end. The same title
        ' also labels qmeasure.
        Dim Title As String = "Tobacco Use: Screening and Cessation Intervation"
        Dim NQF As String = "0028"
        Dim CMS As String = "138"
        Dim populationSQL As String
        ' Integer locals start at zero in VB. Any count not filled by the calls below enters the
        ' rate arithmetic as 0.
        Dim initialPopulation, exclusionPop, exceptionPop, numeratorPop, denomPop, betterValue As Integer
        ' performanceRate stays 0 when the denominator check below fails. That 0 is what gets
        ' reported.
        Dim lowerValue, performanceRate As Decimal
        Dim initialPopSQL As String = ""

        ' qmeasure gathers the population results from each ExecuteAndStratify call and the final
        ' rate before it is added to QualityMeasures.
        Dim qmeasure As New qrdabuilder.QDACreator.QualityMeasureStats
        qmeasure.MeasureTitle = Title
        qmeasure.CMS_No = 138
        qmeasure.NQF_No = 28
        ' These fixed identifiers travel with the measure record. Keep them unchanged unless the
        ' measure definition itself changes.
        qmeasure.VersionNeutralIdentifier = "e35791df-5b25-41bb-b260-673337bc44a8"
        qmeasure.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-5cd94a4d64fa"

        'Create Population Base SQL (Initial Population)
        populationSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        ' populationSQL holds only the select-into head for the #population temp table.
        ' initialPopSQL supplies the from/where body, and the two are passed to ExecuteAndStratify
        ' separately.
        initialPopSQL &= " from visits, patient, cases, ethnicity "
        ' BETWEEN includes both ends, so visits on the first and last chosen dates both count. The
        ' dates are embedded as ToShortDateString literals, so the server must read them in the
        ' current culture's short-date format.
        initialPopSQL &= " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        initialPopSQL &= " and visits.patient_id = patient.patient_id "
        initialPopSQL &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        ' *= is SQL Server's legacy outer-join operator. Patients with no matching ethnicity row
        ' are kept, and their ethnicity comes back null.
        initialPopSQL &= " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        ' Age is computed by dbo.GetAge as of the day before the period starts. For example, a
        ' range starting 1/1/2014 tests age on 12/31/2013, and the patient must be at least 18
        ' then.
        initialPopSQL &= " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "
        initialPopSQL &= " and ( "
        ' EXISTS over an aggregate with HAVING works like this: with no GROUP BY the aggregate
        ' yields one row only when at least two matching charged visits fall in the period, and
        ' otherwise yields none. This branch therefore requires two or more qualifying visits.
        initialPopSQL &= " (exists (select count(*) from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Psych Visit - Diagnostic Evaluation','Psych Visit - Psychotherapy','Psychoanalysis','Health & Behavioral Assessment - Individual','Health and Behavioral Assessment - Initial','Office Visit','Occupational Therapy Evaluation','Ophthalmological Services')) having count(*) >= 2))"
        ' Same two-visit test, but matched on the visit type recorded in the quality-measure row
        ' instead of a billed CPT code. STR pads the number to ten characters, right-justified,
        ' and the trims strip that padding so it can equal the text code in the value set.
        initialPopSQL &= " or (exists (select count(*) from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Psych Visit - Diagnostic Evaluation','Psych Visit - Psychotherapy','Psychoanalysis','Health & Behavioral Assessment - Individual','Health and Behavioral Assessment - Initial','Office Visit','Occupational Therapy Evaluation','Ophthalmological Services')) having count(*) >= 2))"
        initialPopSQL &= " or "
        ' Preventive and wellness visits need only one occurrence in the period, so a plain EXISTS
        ' without a count is enough here.
        initialPopSQL &= " (exists (select * from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Annual Wellness Visit','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services - Group Counseling','Preventive Care Services - Other','Preventive Care Services-Individual Counseling','Preventive Care Services-Initial Office Visit, 18 and Up','Face-to-Face Interaction'))))"
        initialPopSQL &= " or (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Annual Wellness Visit','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services - Group Counseling','Preventive Care Services - Other','Preventive Care Services-Individual Counseling','Preventive Care Services-Initial Office Visit, 18 and Up','Face-to-Face Interaction'))))"
        initialPopSQL &= " ) "
        ' Provider match has three alternatives. A treatment row for this visit names the selected
        ' provider. Or treatment rows exist but have no provider, and the case's provider is the
        ' selected one. Or the visit has no treatment rows at all and the case's provider matches.
        ' The selected value is inserted as a bare number.
        initialPopSQL &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        initialPopSQL &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        initialPopSQL &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' This call stores the initial population on qmeasure. It is labelled "Initial Population"
        ' and passes the period's start and end dates along.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.InitialPopulation, populationSQL, initialPopSQL, qmeasure, "Initial Population", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, initialPopulation)

        ' The body is built with &=, so it must be cleared here. Otherwise the next query's text
        ' would follow the previous one and the SQL would be malformed.
        initialPopSQL = ""

        'Create Population Base SQL (Initial Population)
        populationSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        ' Lines from here through the provider filter repeat the initial-population criteria.
        ' Exclusions are then drawn only from patients who would qualify for the initial
        ' population.
        initialPopSQL &= " from visits, patient, cases, ethnicity "
        initialPopSQL &= " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        initialPopSQL &= " and visits.patient_id = patient.patient_id "
        initialPopSQL &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        initialPopSQL &= " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        initialPopSQL &= " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "
        initialPopSQL &= " and ( "
        initialPopSQL &= " (exists (select count(*) from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Psych Visit - Diagnostic Evaluation','Psych Visit - Psychotherapy','Psychoanalysis','Health & Behavioral Assessment - Individual','Health and Behavioral Assessment - Initial','Office Visit','Occupational Therapy Evaluation','Ophthalmological Services')) having count(*) >= 2))"
        initialPopSQL &= " or (exists (select count(*) from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Psych Visit - Diagnostic Evaluation','Psych Visit - Psychotherapy','Psychoanalysis','Health & Behavioral Assessment - Individual','Health and Behavioral Assessment - Initial','Office Visit','Occupational Therapy Evaluation','Ophthalmological Services')) having count(*) >= 2))"
        initialPopSQL &= " or "
        initialPopSQL &= " (exists (select * from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Annual Wellness Visit','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services - Group Counseling','Preventive Care Services - Other','Preventive Care Services-Individual Counseling','Preventive Care Services-Initial Office Visit, 18 and Up','Face-to-Face Interaction'))))"
        initialPopSQL &= " or (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Annual Wellness Visit','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services - Group Counseling','Preventive Care Services - Other','Preventive Care Services-Individual Counseling','Preventive Care Services-Initial Office Visit, 18 and Up','Face-to-Face Interaction'))))"
        initialPopSQL &= " ) "
        initialPopSQL &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        initialPopSQL &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        initialPopSQL &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' The first exception path is a quality-measure row in the period whose tobacco exception
        ' code falls in the Medical Reason value set.
        initialPopSQL &= " and (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and phys_exam_quality_measures.visit_id = v2.visit_id and tobacco_exception_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Medical Reason'))) "
        ' The second exception path is a Limited Life Expectancy diagnosis. Unlike the other
        ' checks, this diagnosis lookup has no visit-date limit, so a diagnosis from any visit
        ' counts.
        initialPopSQL &= " or (exists (select * from visits v2, phys_exam_diagnosis where v2.patient_id = patient.patient_id and v2.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Limited Life Expectancy')))"
        ' The diagnosis path is cancelled when, on a visit before the period end, a status row
        ' marks a Limited Life Expectancy code as Resolved or Inactive. The status row only needs
        ' to carry a code from that value set; it does not have to be the same code as the
        ' diagnosis.
        initialPopSQL &= " and not exists (select * from visits v2, phys_exam_diagnosis_status where v2.patient_id = patient.patient_id and v2.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Limited Life Expectancy')))))"

        ' The population kind is DenominatorExclusions, and the count lands in exclusionPop. The
        ' rate subtracts exclusionPop from the denominator.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.DenominatorExclusions, populationSQL, initialPopSQL, qmeasure, "Denominator Exceptions", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, exclusionPop)

        ' This runs after both the initial and exclusion queries. denomPop is then read as the
        ' denominator in the rate calculation.
        CopyInitialPopToDenominator(qmeasure, denomPop)

        ' Clear the body again before building the numerator query, for the same reason as before.
        initialPopSQL = ""

        'Create Population Base SQL (Initial Population)
        populationSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        ' The numerator repeats the full initial-population criteria, so every numerator patient
        ' also meets the base population filters.
        initialPopSQL &= " from visits, patient, cases, ethnicity "
        initialPopSQL &= " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        initialPopSQL &= " and visits.patient_id = patient.patient_id "
        initialPopSQL &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        initialPopSQL &= " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        initialPopSQL &= " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "
        initialPopSQL &= " and ( "
        initialPopSQL &= " (exists (select count(*) from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Psych Visit - Diagnostic Evaluation','Psych Visit - Psychotherapy','Psychoanalysis','Health & Behavioral Assessment - Individual','Health and Behavioral Assessment - Initial','Office Visit','Occupational Therapy Evaluation','Ophthalmological Services')) having count(*) >= 2))"
        initialPopSQL &= " or (exists (select count(*) from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Psych Visit - Diagnostic Evaluation','Psych Visit - Psychotherapy','Psychoanalysis','Health & Behavioral Assessment - Individual','Health and Behavioral Assessment - Initial','Office Visit','Occupational Therapy Evaluation','Ophthalmological Services')) having count(*) >= 2))"
        initialPopSQL &= " or "
        initialPopSQL &= " (exists (select * from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Annual Wellness Visit','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services - Group Counseling','Preventive Care Services - Other','Preventive Care Services-Individual Counseling','Preventive Care Services-Initial Office Visit, 18 and Up','Face-to-Face Interaction'))))"
        initialPopSQL &= " or (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Annual Wellness Visit','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services - Group Counseling','Preventive Care Services - Other','Preventive Care Services-Individual Counseling','Preventive Care Services-Initial Office Visit, 18 and Up','Face-to-Face Interaction'))))"
        initialPopSQL &= " ) "
        initialPopSQL &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        initialPopSQL &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        initialPopSQL &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' Tobacco-user status comes from medical history tied to the same case as the qualifying
        ' visit, not from any case the patient has. A history entry on a different case does not
        ' qualify.
        initialPopSQL &= " and exists (select * from medicalhistory where medicalhistory.case_id = cases.case_id and ltrim(rtrim(str(medicalhistory.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Tobacco User')))"
        ' The cessation intervention window is the 24 months ending on the period's end date. For
        ' example, an end date of 12/31/2014 looks back to 12/31/2012 inclusive. That reaches back
        ' further than the reporting period itself.
        initialPopSQL &= " and exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & dtpToDate.Value.AddMonths(-24).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and phys_exam_quality_measures.visit_id = v2.visit_id and tobacco_intervention_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Tobacco Use Cessation Counseling','Tobacco Use Cessation Pharmacotherapy'))) "

        ' The numerator count lands in numeratorPop, which becomes the rate's dividend.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.NumeratorPopulation, populationSQL, initialPopSQL, qmeasure, "Numerator Population", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, numeratorPop)

        ' The guard skips the division when exclusions and exceptions leave no positive
        ' denominator. performanceRate then stays 0 instead of causing a divide by zero.
        If denomPop - exclusionPop - exceptionPop > 0 Then
            ' VB's / operator on Integers produces a Double, which is rounded to two places with
            ' banker's rounding and then converted to Decimal. For example, 30 numerator, 50
            ' denominator and 10 exclusions give 30/40 = 0.75.
            performanceRate = CDec(Math.Round(numeratorPop / (denomPop - exclusionPop - exceptionPop), 2))
        End If

        ' PerformanceRate is replaced with a new list holding this measure's single rate. Any
        ' earlier value on qmeasure is discarded.
        qmeasure.PerformanceRate = New ArrayList
        qmeasure.PerformanceRate.Add(performanceRate)
        ' qmeasure is added to the shared QualityMeasures collection only after all three
        ' population runs and the rate are done.
        QualityMeasures.Add(qmeasure)
        ' InsertMetric receives the same counts and rate that were placed on qmeasure.
        InsertMetric(Title, CMS, NQF, denomPop, numeratorPop, exclusionPop, betterValue, lowerValue, performanceRate)
        Return True
    End Function

End Class
