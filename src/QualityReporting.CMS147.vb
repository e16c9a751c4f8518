' Computes one quality measure for the provider chosen in cmbProvider over the dtpFromDate to
' dtpToDate range by building four SQL selection texts and counting patients for each. Every stage
' pairs the same popselect text with its own from/where text and passes both to
' ExecuteAndStratify, along with one shared QualityMeasureStats object. The popselect text gathers
' distinct patients with their sex, race and ethnicity into a #population temp table. The stages
' run in a fixed order: initial population, denominator exceptions, denominator, then numerator.
' Only after all four have run does the method turn the counts into a rounded rate, attach it to
' the stats object, add that object to QualityMeasures and pass the counts to InsertMetric.
Imports Melralin.SchedulerShared.XF.Entities
Imports Melralin.SchedulerShared.XF.Interfaces
Imports Melralin.SchedulerShared

Imports System.Data.SqlClient
Imports System.net
Imports SocketTools.MailMessage


Imports C1.C1Report
Imports melralin.solutions.chirowrite.qrdabuilder

Imports Newtonsoft.Json
Imports XAPI.XAPI
Imports XAPI
Imports melralin.solutions.chirowrite.chirointakehelpers
Imports C1.Win.C1Report
Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Builds and runs the four population queries, then records the rate. The only exit is the
    ''' final Return True, so the method itself has no path that returns False.
    ''' </summary>
    Private Function CMS147_2014() As Boolean
        'vars
        Dim description As String = "Preventive Care and Screening: Influenza Immunization"
        ' InsertMetric receives the measure numbers as text. The stats object gets the same
        ' numbers as integers, so the NQF text "0041" appears there as 41.
        Dim strCMSNumber As String = "147"
        Dim NQF_No As String = "0041"

        ' Per-population counts, filled in stage by stage. They are read only after every stage
        ' has run, and any count that ExecuteAndStratify does not set stays 0.
        Dim den As Integer
        Dim den_exc As Integer
        Dim den_excl As Integer
        Dim num As Integer
        Dim initial_pop As Integer
        Dim perf_code As Integer
        ' Despite its name, denominator_strat ends up holding the performance rate. It stays 0
        ' when the denominator minus exceptions is not positive.
        Dim denominator_strat As Decimal
        Dim numerator_strat As Decimal
        Dim strDataFrom As String = ""

        ' A single stats object is shared by all four ExecuteAndStratify calls, and that same
        ' object is added to QualityMeasures at the end.
        Dim cms As New melralin.solutions.chirowrite.qrdabuilder.QDACreator.QualityMeasureStats
        cms.MeasureTitle = description
        cms.CMS_No = 147
        cms.NQF_No = 41
        ' Fixed identifier strings for the measure, copied onto the stats object as given.
        cms.VersionNeutralIdentifier = "a244aa29-7d11-4616-888a-86e376bfcc6f"
        cms.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-57f49972361a"

        ' Every stage reuses this text unchanged, so each stage's selection is written into a temp
        ' table named #population.
        Dim popselect As String = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"

        ' Value-set name lists are written as complete SQL IN lists, parentheses included, so they
        ' can follow "value_set_name in" directly. Each list is matched against
        ' codes..cqm_value_sets rows with cms_id 147 to obtain the actual codes. This list
        ' identifies influenza-type encounters.
        Const den_pop_criteria_enc_value_set As String = "('Encounter-Influenza','Hemodialysis','Peritoneal Dialysis')"

        ' Exclusion reasons checked against influenza_exclusion_code. Only the exceptions stage
        ' uses them, and only within the influenza encounter window.
        Const exc_resp_value_set As String = "('Influenza Vaccination Declined','Medical Reason','Patient Reason','System Reason')"

        ' Codes that count as vaccination when found in influenza_code. Only the numerator uses
        ' them.
        Const num_occur_vaccine_value_set As String = "('Previous Receipt of Influenza Vaccine','Influenza Vaccination','Influenza Vaccine')"

        ' Office-type visits. A patient qualifies through these only with at least two matching
        ' rows from one source in the period.
        Const strOfficeVisits As String = "('Office Visit','Outpatient Consultation','Care Services in Long-Term Residential Facility','Home Healthcare Services','Patient Provider Interaction')"
        ' Preventive-care visits. A single matching row in the period is enough.
        Const strPreventiveCare As String = "('Annual Wellness Visit','Discharge Services - Nursing Facility','Hemodialysis','Nursing Facility Visit','Peritoneal Dialysis','Preventive Care - Established Office Visit, 0 to 17','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services - Group Counseling','Preventive Care Services - Other','Preventive Care Services-Individual Counseling','Preventive Care Services-Initial Office Visit, 18 and Up','Preventive Care- Initial Office Visit, 0 to 17')"

        ' Allergy and intolerance reasons. Unlike exc_resp_value_set, these are accepted from any
        ' influenza-type encounter before the window's end, with no lower date bound.
        Const exc_allergy_cc_value_set As String = "('Allergy to Influenza Vaccine','Allergy to eggs','Intolerance to Influenza Vaccine')"
        'INITIAL POPULATION 
        'Patients seen at least two or more times with "Office Visit", 
        'Patients with at least two visits or more and with "Annual Wellness Visit" CPT

        strDataFrom &= " from visits, patient, cases, ethnicity "

        ' The visit itself must fall in the reporting range, and between includes both end dates.
        ' Dates are embedded as quoted short-date text. The joins that follow tie each visit to
        ' its patient and to its case through both patient and case id.
        strDataFrom &= " where visits.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "'"
        strDataFrom &= " and visits.patient_id = patient.patient_id "
        strDataFrom &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        ' *= is the legacy SQL Server outer-join syntax. Patients with no matching ethnicity row
        ' are kept with a null ethnicity description rather than dropped.
        strDataFrom &= " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        ' Age is measured six months before the start date, not at the start. With a start of
        ' 2014-01-01, GetAge is called with 2013-07-01 and must return at least 1.
        strDataFrom &= " and dbo.GetAge(patient.Date_Of_Birth, '" & Me.dtpFromDate.Value.AddMonths(-6).ToShortDateString & "') >= 1 "
        strDataFrom &= " and ( "
        ' An aggregate subquery without GROUP BY returns a row only when its HAVING clause passes.
        ' EXISTS is therefore true only when there are two or more matching charge rows in the
        ' range. Charge rows are counted, so two qualifying charges on the same visit also reach
        ' 2.
        strDataFrom &= " (exists (select count(*) from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strOfficeVisits & ") having count(*) >= 2))"
        ' Same two-or-more test, using the visit type stored in phys_exam_quality_measures instead
        ' of billed CPT codes. STR right-justifies the number with leading spaces, so it is
        ' trimmed before being compared with the text codes.
        strDataFrom &= " or (exists (select count(*) from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strOfficeVisits & ") having count(*) >= 2))"
        strDataFrom &= " or "
        ' The four alternatives are ORed. Office visits need two hits from a single source, and
        ' one charge plus one visit type does not combine. Preventive care needs one hit from
        ' either source.
        strDataFrom &= " (exists (select * from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strPreventiveCare & ")))"
        strDataFrom &= " or (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strPreventiveCare & ")))"
        strDataFrom &= " ) "

        ' Provider attribution is tested per visit. The visit counts if any daily treatment on it
        ' names the selected provider.
        strDataFrom &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & Me.cmbProvider.SelectedValue.ToString & "))"
        ' Otherwise, if some treatment on the visit has no treating provider, the case's provider
        ' must be the selected one. This holds even when other treatments on that visit name other
        ' providers.
        strDataFrom &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ") "
        ' A visit with no treatments at all is attributed by the case's provider. SelectedValue is
        ' inserted as bare text, so it must be a numeric id for the SQL to parse.
        strDataFrom &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ")) "

        ' Initial population count. This from/where text is repeated word for word as the base of
        ' the next three stages, so any change to these criteria has to be made in all four blocks
        ' to keep the populations consistent.
        Me.ExecuteAndStratify(qdacreator.ObservationPopulationInclusion.InitialPopulation, popselect, strDataFrom,
                              cms, "Initial Population", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, initial_pop)


        'DENOMINATOR EXCEPTIONS
        strDataFrom = ""
        ' Rebuilt identically to the initial-population select. strDataFrom was cleared just
        ' above, so the previous stage's text does not carry over.
        popselect = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"


        strDataFrom &= " from visits, patient, cases, ethnicity "

        strDataFrom &= " where visits.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "'"
        strDataFrom &= " and visits.patient_id = patient.patient_id "
        strDataFrom &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        strDataFrom &= " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        strDataFrom &= " and dbo.GetAge(patient.Date_Of_Birth, '" & Me.dtpFromDate.Value.AddMonths(-6).ToShortDateString & "') >= 1 "
        strDataFrom &= " and ( "
        strDataFrom &= " (exists (select count(*) from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strOfficeVisits & ") having count(*) >= 2))"
        strDataFrom &= " or (exists (select count(*) from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strOfficeVisits & ") having count(*) >= 2))"
        strDataFrom &= " or "
        strDataFrom &= " (exists (select * from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strPreventiveCare & ")))"
        strDataFrom &= " or (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strPreventiveCare & ")))"
        strDataFrom &= " ) "

        strDataFrom &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & Me.cmbProvider.SelectedValue.ToString & "))"
        strDataFrom &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ") "
        strDataFrom &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ")) "


        ' Exceptions add one more ANDed group. Its window runs from 92 days before to 91 days
        ' after the start date, inclusive; a start of 2014-01-01 gives 2013-10-01 to 2014-04-02.
        ' In this CPT route, the influenza encounter charge and the exclusion code must be on the
        ' same visit.
        strDataFrom &= " and (exists (select * from visits v2, phys_exam_quality_measures, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.AddDays(-92).ToShortDateString() & "' and '" & Me.dtpFromDate.Value.AddDays(91).ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & den_pop_criteria_enc_value_set & ") and phys_exam_quality_measures.influenza_exclusion_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & exc_resp_value_set & "))"
        ' Same response-based exception, keyed on the visit type instead of a billed charge.
        strDataFrom &= " or exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.AddDays(-92).ToShortDateString() & "' and '" & Me.dtpFromDate.Value.AddDays(91).ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & den_pop_criteria_enc_value_set & ") and phys_exam_quality_measures.influenza_exclusion_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & exc_resp_value_set & ")) "
        ' The allergy routes have only an upper bound, strictly before start plus 91 days, which
        ' is before 2014-04-02 in the example above. An allergy recorded on any earlier
        ' influenza-type encounter therefore qualifies.
        strDataFrom &= " or exists (select * from visits v2, phys_exam_quality_measures, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date < '" & Me.dtpFromDate.Value.AddDays(91).ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & den_pop_criteria_enc_value_set & ") and phys_exam_quality_measures.influenza_exclusion_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & exc_allergy_cc_value_set & "))"
        ' The trailing parentheses close the exceptions group opened at the start of the first
        ' exception line.
        strDataFrom &= " or exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date < '" & Me.dtpFromDate.Value.AddDays(91).ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & den_pop_criteria_enc_value_set & ") and phys_exam_quality_measures.influenza_exclusion_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & exc_allergy_cc_value_set & "))) "

        ' Exceptions are counted by their own query, separate from the denominator query below.
        ' Because the allergy routes have no lower date bound, a patient counted here need not
        ' also match the denominator's encounter window.
        Me.ExecuteAndStratify(qdacreator.ObservationPopulationInclusion.DenominatorExceptions, popselect, strDataFrom,
                                   cms, "Denominator Exceptions", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, den_exc)


        'DENOMINATOR
        strDataFrom = ""
        ' The denominator starts again from the full initial-population text.
        popselect = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"


        strDataFrom &= " from visits, patient, cases, ethnicity "

        strDataFrom &= " where visits.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "'"
        strDataFrom &= " and visits.patient_id = patient.patient_id "
        strDataFrom &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        strDataFrom &= " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        strDataFrom &= " and dbo.GetAge(patient.Date_Of_Birth, '" & Me.dtpFromDate.Value.AddMonths(-6).ToShortDateString & "') >= 1 "
        strDataFrom &= " and ( "
        strDataFrom &= " (exists (select count(*) from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strOfficeVisits & ") having count(*) >= 2))"
        strDataFrom &= " or (exists (select count(*) from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strOfficeVisits & ") having count(*) >= 2))"
        strDataFrom &= " or "
        strDataFrom &= " (exists (select * from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strPreventiveCare & ")))"
        strDataFrom &= " or (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strPreventiveCare & ")))"
        strDataFrom &= " ) "

        strDataFrom &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & Me.cmbProvider.SelectedValue.ToString & "))"
        strDataFrom &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ") "
        strDataFrom &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ")) "


        ' The denominator adds only an influenza-type encounter, found by charge or by visit type,
        ' in the same 92-days-before to 91-days-after window. It does not check exclusion or
        ' vaccine codes.
        strDataFrom &= " and (exists (select * from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.AddDays(-92).ToShortDateString() & "' and '" & Me.dtpFromDate.Value.AddDays(91).ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & den_pop_criteria_enc_value_set & "))"
        strDataFrom &= " or (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.AddDays(-92).ToShortDateString() & "' and '" & Me.dtpFromDate.Value.AddDays(91).ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & den_pop_criteria_enc_value_set & "))))"


        ' Exceptions are not filtered out of this count; they are subtracted from den only when
        ' the rate is calculated.
        Me.ExecuteAndStratify(qdacreator.ObservationPopulationInclusion.Denominator, popselect, strDataFrom,
                              cms, "Denominator", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, den)
        'NUMERATOR POPULATION

        strDataFrom = ""
        ' The numerator also starts again from the full initial-population text.
        popselect = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"


        strDataFrom &= " from visits, patient, cases, ethnicity "

        strDataFrom &= " where visits.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "'"
        strDataFrom &= " and visits.patient_id = patient.patient_id "
        strDataFrom &= " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        strDataFrom &= " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        strDataFrom &= " and dbo.GetAge(patient.Date_Of_Birth, '" & Me.dtpFromDate.Value.AddMonths(-6).ToShortDateString & "') >= 1 "
        strDataFrom &= " and ( "
        strDataFrom &= " (exists (select count(*) from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strOfficeVisits & ") having count(*) >= 2))"
        strDataFrom &= " or (exists (select count(*) from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strOfficeVisits & ") having count(*) >= 2))"
        strDataFrom &= " or "
        strDataFrom &= " (exists (select * from visits v2, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strPreventiveCare & ")))"
        strDataFrom &= " or (exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & strPreventiveCare & ")))"
        strDataFrom &= " ) "

        strDataFrom &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & Me.cmbProvider.SelectedValue.ToString & "))"
        strDataFrom &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ") "
        strDataFrom &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ")) "

        ' The numerator's CPT route needs the influenza encounter charge and a vaccine code in
        ' influenza_code on the same visit within the window. The literal list here names the same
        ' three value sets as den_pop_criteria_enc_value_set. Each numerator route also meets a
        ' denominator route, so every numerator patient also satisfies the denominator query.
        strDataFrom &= " and (exists (select * from visits v2, phys_exam_quality_measures, phys_exam_charges, cpt_codes where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.AddDays(-92).ToShortDateString() & "' and '" & Me.dtpFromDate.Value.AddDays(91).ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and v2.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in ('Encounter-Influenza','Hemodialysis','Peritoneal Dialysis')) and phys_exam_quality_measures.influenza_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & num_occur_vaccine_value_set & "))"
        ' Visit-type route for the numerator; the final parentheses close the group opened on the
        ' line above.
        strDataFrom &= " or exists (select * from visits v2, phys_exam_quality_measures where v2.patient_id = patient.patient_id and v2.visit_date between '" & Me.dtpFromDate.Value.AddDays(-92).ToShortDateString() & "' and '" & Me.dtpFromDate.Value.AddDays(91).ToShortDateString() & "' and v2.visit_id = phys_exam_quality_measures.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & den_pop_criteria_enc_value_set & ") and phys_exam_quality_measures.influenza_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in " & num_occur_vaccine_value_set & ")))"

        ' Exception patients are not removed from this count, so a vaccinated patient with an
        ' exception code appears in both num and den_exc.
        Me.ExecuteAndStratify(qdacreator.ObservationPopulationInclusion.NumeratorPopulation, popselect, strDataFrom,
                              cms, "Numerator Population", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, num)

        'calculate numerator percentage

        If den - den_exc - den_excl > 0 Then denominator_strat = Math.Round(num / (den - den_exc - den_excl), 2)

        'add final to array list
        cms.PerformanceRate = New ArrayList()
        ' The rate is num / (den - den_exc - den_excl). VB's / operator computes it as a Double,
        ' and Math.Round rounds it to two decimals using its default midpoint-to-even rule. For
        ' example, num 30, den 50 and den_exc 5 give 30/45 = 0.666…, stored as 0.67. A fresh
        ' single-item list replaces any earlier PerformanceRate.
        cms.PerformanceRate.Add(denominator_strat)
        ' The stats object, now holding the rate and whatever ExecuteAndStratify recorded on it,
        ' joins the form's QualityMeasures list before InsertMetric writes the counts and rate.
        QualityMeasures.Add(cms)

        'add to metrics for day-to-day calcs
        InsertMetric(description, strCMSNumber, NQF_No, den, num, den_exc, perf_code, numerator_strat, denominator_strat)

        ' Reached whenever no call above throws.
        Return True
    End Function


End Class
