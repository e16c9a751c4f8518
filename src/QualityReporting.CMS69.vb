' Computes a BMI screening and follow-up measure for the provider chosen in cmbProvider over the
' dtpFromDate to dtpToDate range, split into two age strata: 65 and over, and 18 to 64. For each
' stratum it builds SQL for the initial population, the denominator exceptions and the numerator,
' and passes each to ExecuteAndStratify with the matching population kind. It takes the
' denominator from CopyInitialPopToDenominator. Each query is split into a select-into-#population
' prefix (daysSQL) and a from/where body (denomSQL), built from the form's controls. The rate
' worked out from the returned counts is stored on a QualityMeasureStats object, which is then
' added to QualityMeasures and written through InsertMetric.
Imports System.Data.SqlClient

Partial Public Class QualityReporting
    Inherits Global.Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Measures 2013"
    ''' <summary>
    ''' Runs every step for qmsA (the 65-and-over stratum) before any step for qmsB. Before each
    ''' query it clears denomSQL and rebuilds the whole where clause from scratch, so no query
    ''' inherits filters from the one before. A change to a shared filter (dates, age, encounter,
    ''' provider) must therefore be repeated in every block.
    ''' </summary>
    Private Function CMS69_2014() As Boolean
        ' Shared by both stats objects. With a stratum suffix added, it also names the two rows
        ' that InsertMetric writes.
        Dim MeasureTitle As String = "body Mass Index (BMI) screening and follow-up"
        ' CMS_No and NQF_No are kept as strings for InsertMetric. The stats objects get the same
        ' values as integers, so "0421" is stored there as 421.
        Dim CMS_No As String = "69"
        Dim NQF_No As String = "0421"

        Dim daysSQL As String
        Dim ipp, denom, denomExc, denexcp, numer, numCalculation, denExCalculation As Integer
        Dim numRdr As SqlDataReader
        Dim denomSQL As String = ""
        Dim perfRate As Decimal

        ' qmsA collects the 65-and-over results and qmsB the 18-to-64 results. Both get the same
        ' title and measure identifiers and differ only in SecondObsPopulation.
        Dim qmsA As New melralin.solutions.chirowrite.qrdabuilder.QDACreator.QualityMeasureStats
        Dim qmsB As New melralin.solutions.chirowrite.qrdabuilder.QDACreator.QualityMeasureStats

        qmsA.MeasureTitle = MeasureTitle
        qmsA.CMS_No = 69
        qmsA.NQF_No = 421
        ' These identifier literals are repeated on qmsB, so a change must be made in both places.
        qmsA.VersionNeutralIdentifier = "9a031bb8-3d9b-11e1-8634-00237d5bf174"
        qmsA.VersionSpecificIdentifier = "40280381-3e93-d1af-013e-d6e2b772150d"


        qmsB.MeasureTitle = MeasureTitle
        qmsB.CMS_No = 69
        qmsB.NQF_No = 421
        qmsB.VersionNeutralIdentifier = "9a031bb8-3d9b-11e1-8634-00237d5bf174"
        qmsB.VersionSpecificIdentifier = "40280381-3e93-d1af-013e-d6e2b772150d"
        ' Marks qmsB as the second observation population of the same measure. qmsA never sets
        ' this property.
        qmsB.SecondObsPopulation = True

        Dim numerCalc, Stratification_One_Denom_Exceptions, Strafication_Two_Denom_Exceptions As Integer
        Dim perfCalculation As Decimal
        Dim firstStrat, secondStrat, denomCalculation, numCalc As Integer
        Dim secondRate As Decimal

        ' Prefix that selects into #population. Because of distinct, a patient with several
        ' qualifying visits in the range becomes a single row with that patient's sex, race and
        ' ethnicity.
        daysSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        ' Old-style comma joins: the where clause below links visits to patient and cases. The
        ' ethnicity table is joined by the outer-join predicate further down.
        denomSQL += " from visits, patient, cases, ethnicity "
        ' BETWEEN includes both end dates. The dates are spliced in as short-date strings in the
        ' current culture's format, so the database server must read that format.
        denomSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        denomSQL += " and visits.patient_id = patient.patient_id "
        denomSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        ' *= is legacy T-SQL left-outer-join syntax. Patients with no matching ethnicity row stay
        ' in the population with a null ethnicity; they are not dropped.
        denomSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        ' Age is worked out by dbo.GetAge as of the day before the start date. Here >= 65 selects
        ' stratum one; stratum two uses BETWEEN 18 AND 64, which is inclusive. So a 64-year-old
        ' falls only in stratum two, a 65-year-old only in stratum one, and anyone under 18 in
        ' neither.
        denomSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 65 "
        ' This filter drops single visits, not patients: a visit whose quality-measure row has an
        ' exception code from the three listed value sets does not qualify. A different qualifying
        ' visit by the same patient still brings that patient in.
        denomSQL += " and not exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and bmi_exception_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Palliative Care','Patient Reason Refused','Medical or Other reason not done'))) "
        denomSQL += " and ( "
        ' A visit qualifies as an encounter if it has a billed CPT code from 'BMI Encounter Code
        ' Set', or (next line) a SNOMED visit type from the same set.
        denomSQL += " (exists (select * from phys_exam_charges, cpt_codes where visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        ' str() turns the numeric SNOMED id into right-aligned, space-padded text. ltrim and rtrim
        ' strip the padding so the value can match the text codes in cqm_value_sets.
        denomSQL += " or (exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " ) "
        ' Provider attribution has three alternatives. First, a treatment row on the visit names
        ' the chosen provider. SelectedValue must be set, because ToString is called on it and its
        ' text is placed directly into the SQL.
        denomSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        ' Second, when the visit has a treatment row with no treating provider, the case's
        ' provider decides. One such null row is enough, even if other rows name other providers.
        denomSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        ' Third, a visit with no treatment rows at all is attributed through the case's provider
        ' alone.
        denomSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "




        ' The body built above is the base filter for stratum one. The exception and numerator
        ' queries below repeat it word for word and add conditions, so they select subsets of this
        ' initial population.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.InitialPopulation, daysSQL, denomSQL, qmsA, "Initial Population 1", 1,
                           dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, firstStrat)

        denomSQL = ""
        ' Rebuilds the same base filter for the stratum-one denominator exceptions, which then add
        ' the pregnancy conditions.
        daysSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        denomSQL += " from visits, patient, cases, ethnicity "
        denomSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        denomSQL += " and visits.patient_id = patient.patient_id "
        denomSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        denomSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        denomSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 65 "
        denomSQL += " and not exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and bmi_exception_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Palliative Care','Patient Reason Refused','Medical or Other reason not done'))) "
        denomSQL += " and ( "
        denomSQL += " (exists (select * from phys_exam_charges, cpt_codes where visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " or (exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " ) "
        denomSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        denomSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        denomSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' A patient is an exception if a Pregnancy Dx is recorded on any of that patient's visits,
        ' matched either by ICD code through diagnostic_codes or by SNOMED id. The inner visits
        ' table hides the outer one, so this visit's date is not limited to the reporting range.
        denomSQL += " and (exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx')))"
        denomSQL += " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx'))))"
        ' The exception is cancelled if a Pregnancy Dx was marked Resolved or Inactive on a visit
        ' dated before the start date. The next line is the same check through the SNOMED id. A
        ' status recorded during the range does not cancel it.
        denomSQL += " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx')))"
        denomSQL += " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx')))"


        ' denexcp, passed last, is the exceptions figure that is subtracted from denom in the
        ' stratum-one rate.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.DenominatorExceptions, daysSQL, denomSQL, qmsA, "Denominator Exceptions 1", 1,
                           dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, denexcp)

        ' Called only after the initial-population and exception queries for qmsA have run. denom,
        ' passed here, is the denominator used in the stratum-one rate.
        CopyInitialPopToDenominator(qmsA, denom)

        ' Third rebuild of the stratum-one base filter, this time for the numerator. Unlike
        ' stratum two, it has no pregnancy exclusion.
        denomSQL = ""
        daysSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        denomSQL += " from visits, patient, cases, ethnicity "
        denomSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        denomSQL += " and visits.patient_id = patient.patient_id "
        denomSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        denomSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        denomSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 65 "
        denomSQL += " and not exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and bmi_exception_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Palliative Care','Patient Reason Refused','Medical or Other reason not done'))) "
        denomSQL += " and ( "
        denomSQL += " (exists (select * from phys_exam_charges, cpt_codes where visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " or (exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " ) "
        denomSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        denomSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        denomSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        denomSQL += " and ( "
        ' For patients 65 and over there are three numerator branches. This one is a normal BMI of
        ' at least 23 and under 30, which counts without any follow-up.
        denomSQL += " exists (select * from visits v2, phy_exam_vital_men_post where v2.patient_id = patient.patient_id and v2.visit_id = phy_exam_vital_men_post.visit_id and phy_exam_vital_men_post.vital_bmi_score is not null and phy_exam_vital_men_post.vital_bmi_score != '' "
        ' Only the latest visit with a non-empty BMI counts, within a window from six months
        ' before the start date through the end date. v2's date must equal that latest date, so
        ' any visit on that same day can supply the score. If there is no BMI in the window, the
        ' max is null, the equality fails, and the patient is not in the numerator.
        denomSQL += " and visit_Date = (select max(visit_date) from visits v3, phy_exam_vital_men_post phy2 where patient.patient_id = v3.patient_id and v3.visit_id = phy2.visit_id and phy2.vital_bmi_score is not null and phy2.vital_bmi_score != '' and v3.visit_date between '" & dtpFromDate.Value.AddMonths(-6).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "') "
        ' The BMI is stored as text and converted to a decimal here; null and empty values are
        ' screened out above. For example, 29.99 counts here, while 30.00 falls to the
        ' above-normal branch.
        denomSQL += " and convert(decimal(7,2),phy_exam_vital_men_post.vital_bmi_score) >= 23 and convert(decimal(5,2),vital_bmi_score) < 30 )"
        ' Second branch: joins the visit's quality-measure row so that the follow-up action
        ' recorded on that same latest BMI visit can be checked.
        denomSQL += " or exists (select * from visits v2, phy_exam_vital_men_post, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_id = phy_exam_vital_men_post.visit_id and phy_exam_vital_men_post.vital_bmi_score is not null and phy_exam_vital_men_post.vital_bmi_score != '' and v2.visit_id = phys_exam_quality_measures.visit_id "
        denomSQL += " and visit_Date = (select max(visit_date) from visits v3, phy_exam_vital_men_post phy2 where patient.patient_id = v3.patient_id and v3.visit_id = phy2.visit_id and phy2.vital_bmi_score is not null and phy2.vital_bmi_score != '' and v3.visit_date between '" & dtpFromDate.Value.AddMonths(-6).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "') "
        ' A BMI of 30 or more counts only with an action code from the above-normal follow-up,
        ' above-normal medications or referral value sets. For example, a latest BMI of 31.2 with
        ' no action code leaves the patient out of the numerator.
        denomSQL += " and convert(decimal(7,2),phy_exam_vital_men_post.vital_bmi_score) >= 30 and phys_exam_quality_measures.bmi_action_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Above Normal Follow-up','Above Normal Medications','Referrals where weight assessment may occur')))"
        denomSQL += " or exists (select * from visits v2, phy_exam_vital_men_post, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_id = phy_exam_vital_men_post.visit_id and phy_exam_vital_men_post.vital_bmi_score is not null and phy_exam_vital_men_post.vital_bmi_score != '' and v2.visit_id = phys_exam_quality_measures.visit_id "
        denomSQL += " and visit_Date = (select max(visit_date) from visits v3, phy_exam_vital_men_post phy2 where patient.patient_id = v3.patient_id and v3.visit_id = phy2.visit_id and phy2.vital_bmi_score is not null and phy2.vital_bmi_score != '' and v3.visit_date between '" & dtpFromDate.Value.AddMonths(-6).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "') "
        ' A BMI under 23 counts only with an action code from the below-normal follow-up,
        ' below-normal medications or referral value sets.
        denomSQL += " and convert(decimal(7,2),phy_exam_vital_men_post.vital_bmi_score) < 23 and phys_exam_quality_measures.bmi_action_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Below Normal Follow up','Below Normal Medications','Referrals where weight assessment may occur')))"
        denomSQL += " ) "

        ' numerCalc, passed last, is the numerator count that the stratum-one rate divides.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.NumeratorPopulation, daysSQL, denomSQL, qmsA, "Numerator Population 1", 1,
                           dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, numerCalc)

        'calculate percentage
        If denom - denexcp - Stratification_One_Denom_Exceptions > 0 Then perfCalculation = Math.Round(numerCalc / (denom - denexcp - Stratification_One_Denom_Exceptions), 2)

        ' The rate computed just above is numerCalc divided by denom less the subtracted exception
        ' counts, rounded to two places. VB's / on integers gives a fractional result, so 30 over
        ' a divisor of 40 gives 0.75, not 0. If the divisor is zero or negative, no division
        ' happens and perfCalculation stays 0. PerformanceRate is replaced with a new list holding
        ' that single value.
        qmsA.PerformanceRate = New ArrayList
        qmsA.PerformanceRate.Add(perfCalculation)
        ' qmsA is added before qmsB, so QualityMeasures receives the 65-and-over stratum first.
        QualityMeasures.Add(qmsA)

        ' Writes the stratum-one row, labelled " (>=65)", with its denominator, numerator,
        ' exceptions and rate.
        InsertMetric(MeasureTitle & " (>=65)", CMS_No, NQF_No, denom, numerCalc, denexcp, denomExc, perfRate, perfCalculation)

        ' From here on the same three queries are repeated for qmsB. Only the age range, the
        ' pregnancy exclusion on the numerator and the BMI cut-offs differ.
        denomSQL = ""
        daysSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        denomSQL += " from visits, patient, cases, ethnicity "
        denomSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        denomSQL += " and visits.patient_id = patient.patient_id "
        denomSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        denomSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        ' Stratum two: age 18 to 64 inclusive as of the day before the start date. The rest of the
        ' filter matches stratum one.
        denomSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') between 18 and 64 "
        denomSQL += " and not exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and bmi_exception_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Palliative Care','Patient Reason Refused','Medical or Other reason not done'))) "
        denomSQL += " and ( "
        denomSQL += " (exists (select * from phys_exam_charges, cpt_codes where visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " or (exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " ) "
        denomSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        denomSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        denomSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' Initial population for qmsB; secondStrat is passed last.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.InitialPopulation, daysSQL, denomSQL, qmsB, "Initial Population 2", 1,
                           dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, secondStrat)

        denomSQL = ""
        daysSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        denomSQL += " from visits, patient, cases, ethnicity "
        denomSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        denomSQL += " and visits.patient_id = patient.patient_id "
        denomSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        denomSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        ' Same age band as the stratum-two initial population. The pregnancy conditions below
        ' match stratum one's exception rule exactly.
        denomSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') between 18 and 64 "
        denomSQL += " and not exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and bmi_exception_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Palliative Care','Patient Reason Refused','Medical or Other reason not done'))) "
        denomSQL += " and ( "
        denomSQL += " (exists (select * from phys_exam_charges, cpt_codes where visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " or (exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " ) "
        denomSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        denomSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        denomSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        denomSQL += " and (exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx')))"
        denomSQL += " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx'))))"
        denomSQL += " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx')))"
        denomSQL += " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx')))"

        ' The count passed last, Strafication_Two_Denom_Exceptions, is subtracted in the
        ' stratum-two rate.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.DenominatorExceptions, daysSQL, denomSQL, qmsB, "Denominator Exceptions 2", 1,
                           dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, Strafication_Two_Denom_Exceptions)

        ' Placed after the stratum-two initial-population and exception queries. denomCalculation
        ' is the denominator for secondRate.
        CopyInitialPopToDenominator(qmsB, denomCalculation)

        denomSQL = ""
        daysSQL = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        denomSQL += " from visits, patient, cases, ethnicity "
        denomSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        denomSQL += " and visits.patient_id = patient.patient_id "
        denomSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        denomSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        ' Numerator base filter for stratum two, with the 18-to-64 age band.
        denomSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') between 18 and 64 "
        denomSQL += " and not exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and bmi_exception_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Palliative Care','Patient Reason Refused','Medical or Other reason not done'))) "
        denomSQL += " and ( "
        denomSQL += " (exists (select * from phys_exam_charges, cpt_codes where visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " or (exists (select * from phys_exam_quality_measures where visits.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))))"
        denomSQL += " ) "
        denomSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        denomSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        denomSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        denomSQL += " and not ((exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx')))"
        denomSQL += " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx'))))"
        denomSQL += " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx')))"
        denomSQL += " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx'))))"
        denomSQL += " and ( "
        ' Same latest-BMI rule as stratum one: only the most recent non-empty score within the
        ' window decides.
        denomSQL += " exists (select * from visits v2, phy_exam_vital_men_post where v2.patient_id = patient.patient_id and v2.visit_id = phy_exam_vital_men_post.visit_id and phy_exam_vital_men_post.vital_bmi_score is not null and phy_exam_vital_men_post.vital_bmi_score != '' "
        denomSQL += " and visit_Date = (select max(visit_date) from visits v3, phy_exam_vital_men_post phy2 where patient.patient_id = v3.patient_id and v3.visit_id = phy2.visit_id and phy2.vital_bmi_score is not null and phy2.vital_bmi_score != '' and v3.visit_date between '" & dtpFromDate.Value.AddMonths(-6).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "') "
        ' Normal band for 18 to 64 is at least 18.5 and under 25. For example, 24.9 counts with no
        ' follow-up, while 25.0 needs an above-normal action code.
        denomSQL += " and convert(decimal(7,2),phy_exam_vital_men_post.vital_bmi_score) >= 18.5 and convert(decimal(5,2),vital_bmi_score) < 25 )"
        denomSQL += " or exists (select * from visits v2, phy_exam_vital_men_post, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_id = phy_exam_vital_men_post.visit_id and phy_exam_vital_men_post.vital_bmi_score is not null and phy_exam_vital_men_post.vital_bmi_score != '' and v2.visit_id = phys_exam_quality_measures.visit_id "
        denomSQL += " and visit_Date = (select max(visit_date) from visits v3, phy_exam_vital_men_post phy2 where patient.patient_id = v3.patient_id and v3.visit_id = phy2.visit_id and phy2.vital_bmi_score is not null and phy2.vital_bmi_score != '' and v3.visit_date between '" & dtpFromDate.Value.AddMonths(-6).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "') "
        ' A BMI of 25 or more counts only with a code from the above-normal follow-up,
        ' above-normal medications or referral value sets, recorded on that latest BMI visit.
        denomSQL += " and convert(decimal(7,2),phy_exam_vital_men_post.vital_bmi_score) >= 25 and phys_exam_quality_measures.bmi_action_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Above Normal Follow-up','Above Normal Medications','Referrals where weight assessment may occur')))"
        denomSQL += " or exists (select * from visits v2, phy_exam_vital_men_post, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_id = phy_exam_vital_men_post.visit_id and phy_exam_vital_men_post.vital_bmi_score is not null and phy_exam_vital_men_post.vital_bmi_score != '' and v2.visit_id = phys_exam_quality_measures.visit_id "
        denomSQL += " and visit_Date = (select max(visit_date) from visits v3, phy_exam_vital_men_post phy2 where patient.patient_id = v3.patient_id and v3.visit_id = phy2.visit_id and phy2.vital_bmi_score is not null and phy2.vital_bmi_score != '' and v3.visit_date between '" & dtpFromDate.Value.AddMonths(-6).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "') "
        ' A BMI under 18.5 counts only with a code from the below-normal follow-up, below-normal
        ' medications or referral value sets. For example, 17.0 with no action code is left out.
        denomSQL += " and convert(decimal(7,2),phy_exam_vital_men_post.vital_bmi_score) < 18.5 and phys_exam_quality_measures.bmi_action_code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Below Normal Follow up','Below Normal Medications','Referrals where weight assessment may occur')))"
        denomSQL += " ) "

        ' numCalc, passed last, is the numerator count that the stratum-two rate divides.
        ExecuteAndStratify(qrdabuilder.QDACreator.ObservationPopulationInclusion.NumeratorPopulation, daysSQL, denomSQL, qmsB, "Numerator Population 2", 1,
                           dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, numCalc)

        'calculate percentage
        If denomCalculation - Strafication_Two_Denom_Exceptions - numer > 0 Then secondRate = Math.Round(numCalc / (denomCalculation - Strafication_Two_Denom_Exceptions - numer), 2)


        ' secondRate (computed just above) is numCalc divided by the adjusted divisor and rounded
        ' to two places. It stays 0 when that divisor is not positive. Like qmsA, qmsB gets a
        ' fresh one-item list.
        qmsB.PerformanceRate = New ArrayList
        qmsB.PerformanceRate.Add(secondRate)
        ' Added after qmsA, so the 18-to-64 stratum is second in QualityMeasures.
        QualityMeasures.Add(qmsB)

        ' Writes the stratum-two row, labelled " 18-64", with denomCalculation, numCalc, the
        ' stratum-two exceptions and secondRate.
        InsertMetric(MeasureTitle & " 18-64", CMS_No, NQF_No, denomCalculation, numCalc, Strafication_Two_Denom_Exceptions, denomExc, perfRate, secondRate)

        ' Every path that reaches the end returns True; no path in this function returns False.
        Return True
    End Function
#End Region

End Class
