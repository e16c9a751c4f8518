' Computes a high blood pressure quality measure for the provider and date range chosen on the
' form by building SQL text and passing it to ExecuteAndStratify three times. The first pass finds
' adults aged 18 to 84 with an essential hypertension diagnosis and a qualifying visit with that
' provider in the period. The second narrows that group to patients with pregnancy, renal disease
' or dialysis records. The third keeps those whose latest blood pressure is under 140/90 and who
' are outside the second group. The rate then goes to the report object, QualityMeasures and
' InsertMetric.
Imports C1.Win.C1FlexGrid
Imports Melralin.Solutions.swGlobals.swglobal

Partial Public Class QualityReporting
	Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Windows Form Designer generated code "


#End Region


	''' <summary>
	''' Reads dtpFromDate, dtpToDate and cmbProvider from the form and appends to QualityMeasures.
	''' Each count is the last argument of an ExecuteAndStratify or CopyInitialPopToDenominator
	''' call, and only those counts can be nonzero when the rate is worked out. Every path that
	''' reaches the end returns True.
	''' </summary>
	Private Function CMS165_2014() As Boolean

		Dim CMSName As String = "Controlling High Blood Pressure"
		Dim CMS As String = "165"
		' Kept as text so "0018" keeps its leading zeros for InsertMetric, while the report object
		' below stores the plain number 18.
		Dim NQF As String = "0018"

		' denominatorExclusions, numeratorExclusions and performanceNotMet are never assigned
		' below. They stay at zero in the rate and in the InsertMetric call.
		Dim denominatorPatients, denominatorExceptions, denominatorExclusions As Integer
		Dim numeratorPatients, numeratorExclusions As Integer
		Dim performanceRate As Decimal
		Dim initialPopulation As Integer
		Dim performanceNotMet As Decimal

		Dim qualityReport As melralin.solutions.chirowrite.qrdabuilder.QDACreator.QualityMeasureStats
		qualityReport = New melralin.solutions.chirowrite.qrdabuilder.QDACreator.QualityMeasureStats
		qualityReport.MeasureTitle = CMSName
		qualityReport.CMS_No = 165
		qualityReport.NQF_No = 18
		' Fixed identifiers for this measure are copied onto the report object unchanged.
		qualityReport.VersionNeutralIdentifier = "abdc37cc-bac6-4156-9b91-d1be2c8b7268"
		qualityReport.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-66bc02da4dee"

		Dim population As String = ""
		' populationDef holds the SELECT ... INTO #population with no FROM, and population starts
		' at FROM. The pair together forms one statement, and keeping them apart lets the
		' from-and-where text be reused alone as a subquery in the numerator pass.
		Dim populationDef As String = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
		population &= " from visits, patient, cases, ethnicity "
		population = population & " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
		population = population & " and visits.patient_id = patient.patient_id "
		population = population & " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
		' The old-style *= outer join keeps patients with no matching ethnicity row, giving them a
		' null ethnicity instead of dropping them.
		population = population & " and patient.ethnicity_id *= ethnicity.ethnicity_id "

		' Age is measured on the day before the period starts, and both bounds use that same date.
		' That gives 18 through 84 inclusive.
		population = population & " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "      '	Age >= 18  '
		population = population & " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') < 85 "       ' Age < 85 '
		' A hypertension diagnosis counts if either its diagnostic code or its SNOMED id is in the
		' value set. This subquery declares its own visits, so a diagnosis from any date
		' qualifies. The numeric SNOMED id goes through str(), which right-justifies it in a
		' padded field, so it is trimmed before it is compared with the text codes.
		population = population & " and ((exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Essential Hypertension')))"
		population = population & " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Essential Hypertension'))))"
		' Drops patients with a status row marked Resolved or Inactive, on a visit before the
		' period start, for a code listed in cqm_icd_diabetes_map. The next line does the same
		' through the SNOMED map.
		population = population & " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select icd_code from cqm_icd_diabetes_map))"
		population = population & " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = str(phys_exam_diagnosis_status.visit_id) and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.snomed_ct_id in (select snomed_id from cqm_snomed_diabetes_map)))"
		population = population & " and ( "
		' This subquery does not declare visits, so visits.visit_id refers to the outer row. The
		' charge or visit type must therefore be on the same visit that passed the period date
		' test.
		population = population & " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
		population = population & " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
		population = population & " ) "
		' Provider match has three branches: a treatment row naming the provider; a treatment row
		' with no provider while the case belongs to the provider; or no treatment rows at all
		' while the case belongs to the provider. The combo value is inserted unquoted, so it must
		' be a numeric id.
		population = population & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
		population = population & " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
		population = population & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "


		' initialPopulation is handed over here but not read again in this method. The denominator
		' comes from CopyInitialPopToDenominator instead.
		ExecuteAndStratify(qrdaBuilder.QDACreator.ObservationPopulationInclusion.InitialPopulation, populationDef, population, qualityReport, "Initial Population", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, initialPopulation)

		' The second and third passes repeat the base conditions word for word. A change to them
		' must be made in all three copies, or the groups will stop nesting inside one another.
		population = ""
		populationDef = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
		population &= " from visits, patient, cases, ethnicity "
		population = population & " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
		population = population & " and visits.patient_id = patient.patient_id "
		population = population & " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
		population = population & " and patient.ethnicity_id *= ethnicity.ethnicity_id "

		population = population & " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "      '	Age >= 18  '
		population = population & " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') < 85 "       ' Age < 85 '
		population = population & " and ((exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Essential Hypertension')))"
		population = population & " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Essential Hypertension'))))"
		population = population & " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select icd_code from cqm_icd_diabetes_map))"
		population = population & " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = str(phys_exam_diagnosis_status.visit_id) and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.snomed_ct_id in (select snomed_id from cqm_snomed_diabetes_map)))"
		population = population & " and ( "
		population = population & " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
		population = population & " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
		population = population & " ) "
		population = population & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
		population = population & " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
		population = population & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

		' The added block reads as (diagnosis A or B) and (no resolved C and no resolved D), or
		' dialysis code E, because AND binds tighter than OR. A patient with a dialysis code but
		' no pregnancy or kidney diagnosis still qualifies through E alone.
		population &= " and (( "
		' The diagnosis visit must be strictly before the end date, so a diagnosis recorded on the
		' last day of the period is not counted. The resolved-status checks below use the start
		' date instead.
		population &= " exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Pregnancy','End Stage Renal Disease','Chronic Kidney Disease, Stage 5')))"
		population &= " or exists (select * from visits, phys_exam_diagnosis where  visits.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Pregnancy','End Stage Renal Disease','Chronic Kidney Disease, Stage 5'))) "
		population &= " ) "
		population &= " and ((not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Pregnancy','End Stage Renal Disease','Chronic Kidney Disease, Stage 5')))"
		population &= " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Pregnancy','End Stage Renal Disease','Chronic Kidney Disease, Stage 5')))))"
		' The v3 alias carries no date condition, so a dialysis-related code on any of the
		' patient's visits qualifies.
		population &= " or (exists (select * from visits v3, phys_exam_quality_measures where v3.patient_id = patient.patient_id and v3.visit_id = phys_exam_quality_measures.visit_id and blood_pressure_exclusion in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Dialysis Education','Dialysis Services','ESRD Monthly Outpatient Services','Kidney Transplant','Other Services Related to Dialysis','Vascular Access for Dialysis'))))"
		population &= ")"

		Dim exceptionPopulation As String = population
		' This call passes the DenominatorExclusions enum value with the label "Denominator
		' Exceptions". Its count lands in denominatorExceptions, which the rate subtracts.
		ExecuteAndStratify(qrdaBuilder.QDACreator.ObservationPopulationInclusion.DenominatorExclusions, populationDef, population, qualityReport, "Denominator Exceptions", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, denominatorExceptions)

		' Fills denominatorPatients from the initial population already on qualityReport. The
		' numerator pass does not change it.
		CopyInitialPopToDenominator(qualityReport, denominatorPatients)

		' The numerator is rebuilt from the same base conditions plus the blood pressure target.
		' Patients in the exception group are left out of the numerator.
		population = ""
		populationDef = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
		population &= " from visits, patient, cases, ethnicity "
		population = population & " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
		population = population & " and visits.patient_id = patient.patient_id "
		population = population & " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
		population = population & " and patient.ethnicity_id *= ethnicity.ethnicity_id "

		population = population & " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "      '	Age >= 18  '
		population = population & " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') < 85 "       ' Age < 85 '
		population = population & " and ((exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Essential Hypertension')))"
		population = population & " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Essential Hypertension'))))"
		population = population & " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select icd_code from cqm_icd_diabetes_map))"
		population = population & " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = str(phys_exam_diagnosis_status.visit_id) and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.snomed_ct_id in (select snomed_id from cqm_snomed_diabetes_map)))"
		population = population & " and ( "
		population = population & " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
		population = population & " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
		population = population & " ) "
		population = population & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
		population = population & " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
		population = population & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
		' Looks for the patient's latest visit date that has a reading where both blood pressure
		' parts pass ISNUMERIC. Neither query limits that date to the period. On that date, a
		' reading must have systolic part1 under 140 and diastolic part2 under 90.
		population &= " and exists (select * from visits v1, phy_exam_vital_men_post where v1.patient_id = patient.patient_id and v1.visit_id = phy_exam_vital_men_post.visit_id and visit_date = " & _
			"(select max(visit_date) from visits v2, phy_exam_vital_men_post where v2.patient_id = patient.patient_id and v2.visit_id = phy_exam_vital_men_post.visit_id and isnumeric(phy_exam_vital_men_post.vital_bp_part1) = 1 and isnumeric(phy_exam_vital_men_post.vital_bp_part2) = 1) " & _
			"and case when ltrim(rtrim(vital_bp_part1)) not like '%[^0-9.]%' and vital_bp_part1 like '%[0-9]%' and vital_bp_part1 not like '%.%.%' and len(vital_bp_part1) <= 30 then convert(decimal(38,4), ltrim(rtrim(vital_bp_part1))) end < 140 " & _
			"and case when ltrim(rtrim(vital_bp_part2)) not like '%[^0-9.]%' and vital_bp_part2 like '%[0-9]%' and vital_bp_part2 not like '%.%.%' and len(vital_bp_part2) <= 30 then convert(decimal(38,4), ltrim(rtrim(vital_bp_part2))) end < 90 " & _
			"and phy_exam_vital_men_post.vital_bp_part1 is not null and phy_exam_vital_men_post.vital_bp_part2 is not null) "
		' exceptionPopulation starts at FROM, so prefixing "select patient.patient_id" turns it
		' into a full subquery over its own patient table. This removes every patient in the
		' exception group from the numerator.
		population &= " and patient.patient_id not in (select patient.patient_id " & exceptionPopulation & ") "

		' numeratorPatients takes the count from this pass. It is the dividend in the rate below.
		ExecuteAndStratify(qrdaBuilder.QDACreator.ObservationPopulationInclusion.NumeratorPopulation, populationDef, population, qualityReport, "Numerator Population", 1, dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, False, numeratorPatients)


		' The guard skips division when exceptions and exclusions use up the whole denominator,
		' and performanceRate then stays at zero. With 50 denominator patients, 5 exceptions and
		' 30 in the numerator, the division is 30 / 45 = 0.666…, which rounds to 0.67.
		If denominatorPatients - denominatorExceptions - denominatorExclusions > 0 Then
			performanceRate = Math.Round(numeratorPatients / (denominatorPatients - denominatorExceptions - denominatorExclusions), 2)
		End If
		' A new list holding the single rate, which is zero when the guard above was not met.
		qualityReport.PerformanceRate = New ArrayList
		qualityReport.PerformanceRate.Add(performanceRate)

		' Adds the filled report object to the form's QualityMeasures collection, alongside any
		' other measures already there.
		QualityMeasures.Add(qualityReport)

		' InsertMetric receives the text forms of the CMS and NQF numbers, plus the unassigned
		' counters at zero.
		InsertMetric(CMSName, CMS, NQF, denominatorPatients, numeratorPatients, denominatorExceptions, numeratorExclusions, performanceNotMet, performanceRate)

		Return True

	End Function

End Class
