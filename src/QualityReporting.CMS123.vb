' Computes the diabetes foot exam quality measure for the selected provider and date range by
' running three SQL passes: initial population, denominator exclusions, then numerator. Each pass
' pairs the same select-into-#population head with a where clause concatenated from the form's
' date pickers and provider combo, and hands both, with one shared QualityMeasureStats object, to
' ExecuteAndStratify. The exclusion predicate is cut out of the second query and negated inside
' the third, so those two queries must stay in step. The resulting counts become a rounded
' performance rate that is stored on the stats object, added to QualityMeasures and written
' through InsertMetric.
Imports melralin.solutions.chirowrite.qrdabuilder.QDACreator

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "divider"

    ''' <summary>
    ''' Builds and runs the three population queries in a fixed order, because the numerator query
    ''' reuses text captured while the exclusion query is built. It returns True on every path that
    ''' reaches the end.
    ''' </summary>
    Private Function CMS123_2014() As Boolean

        ' Denominator count, passed to CopyInitialPopToDenominator and used as the starting
        ' divisor of the rate.
        Dim total As Integer
        ' Excluded count from the exclusion pass, subtracted from the divisor of the rate.
        Dim totalExcluded As Integer
        Dim populationTotal As Integer
        Dim populationComplete As Integer

        ' INSERT TO DATABASE FOR AGGREGATE REPORTING
        Dim NQMeasure As String = "Diabetes Foot Exam"
        ' String forms of the measure numbers sent to InsertMetric; CMS_No and NQF_No below hold
        ' the same numbers as integers.
        Dim callID As String = "123"
        Dim soNumber As String = "0056"
        Dim idNumerator As Integer
        Dim idDenominatorExcept As Integer
        Dim rate As Decimal
        Dim uniqueValues As Decimal
        Dim strSQL As String = ""

        ' One stats object is shared by all three ExecuteAndStratify calls and then added to
        ' QualityMeasures, so every population's results are recorded on it.
        Dim measureStats As QualityMeasureStats
        measureStats = New QualityMeasureStats
        measureStats.MeasureTitle = NQMeasure
        measureStats.CMS_No = 123
        measureStats.NQF_No = 56
        ' Fixed identifier strings for this measure, kept on the stats object alongside the titles
        ' and numbers.
        measureStats.VersionNeutralIdentifier = "c0d72444-7c26-4863-9b51-8080f8928a85"
        measureStats.VersionSpecificIdentifier = "40280381-3d61-56a7-013e-5d11abe068eb"

        ' SELECT ... INTO with a # name creates a SQL Server temporary table, so every pass uses
        ' the same head and only the where clause in strSQL changes.
        Dim strSelect As String = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        strSQL += " from visits, patient, cases, ethnicity "
        ' BETWEEN includes both ends, so visits dated on the first or the last picked day count.
        ' Dates are embedded as short-date literals in the current culture's format.
        strSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        strSQL += " and visits.patient_id = patient.patient_id "
        strSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        ' *= is the legacy T-SQL left outer join, so patients with no matching ethnicity row are
        ' kept with a null ethnicity.
        strSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        ' Age is measured on the day before the period start and must be 18 or more and under 75;
        ' a patient aged 74 on that day qualifies, one aged 75 does not.
        strSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "
        strSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') < 75 "
        ' A diabetes diagnosis is matched two ways: through diagnostic_codes by code, or by the
        ' SNOMED id on the diagnosis row. str() right-pads a number into a fixed-width string, so
        ' ltrim/rtrim are needed before comparing it with value set codes.
        strSQL += " and ((exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes')))"
        strSQL += " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes'))))"
        ' Drops patients whose diabetes was marked Resolved or Inactive on a visit before the
        ' period start, again checked by code and by SNOMED id.
        strSQL += " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes')))"
        strSQL += " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = str(phys_exam_diagnosis_status.visit_id) and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes'))))"
        strSQL += " and ( "
        ' The visit must be a qualifying encounter, shown either by a billed CPT code or by a
        ' SNOMED visit type recorded on the visit, in any of the listed value sets.
        strSQL += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
        strSQL += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
        strSQL += " ) "
        ' Attributes the visit to the chosen provider in three ways: a treatment row naming that
        ' provider, treatment rows with no provider where the case belongs to that provider, or no
        ' treatment rows at all where the case belongs to that provider. SelectedValue is inserted
        ' unquoted, so it must be numeric.
        strSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        strSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        strSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' Initial Population pass; its count goes into populationTotal.
        ExecuteAndStratify(ObservationPopulationInclusion.PopulationInclusion, strSelect, strSQL, measureStats, "Initial Population", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, populationTotal)

        ' Exclusion pass: it repeats the Initial Population criteria so that only patients already
        ' in that population can be counted as excluded.
        strSQL = ""
        strSelect = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        strSQL += " from visits, patient, cases, ethnicity "
        strSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        strSQL += " and visits.patient_id = patient.patient_id "
        strSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        strSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        strSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "
        strSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') < 75 "
        strSQL += " and ((exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes')))"
        strSQL += " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes'))))"
        strSQL += " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes')))"
        strSQL += " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes'))))"
        strSQL += " and ( "
        strSQL += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
        strSQL += " or exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up')))"
        strSQL += " ) "
        strSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        strSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        strSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        strSQL += " and "
        ' Marks where the exclusion block begins, so Substring below can lift exactly that block
        ' for reuse in the numerator query.
        Dim exclusionStart As Integer = strSQL.Length
        ' Outer parentheses keep the block one self-contained predicate; the numerator wraps it in
        ' not (...), so anything added here must stay balanced between this point and the end of
        ' the block.
        strSQL += " (( "
        ' First exclusion: a bilateral amputee diagnosis on a visit before the period end, matched
        ' by code or by SNOMED id.
        strSQL += " exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Bilateral Amputee'))"
        strSQL += " or exists (select * from visits, phys_exam_diagnosis where  visits.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Bilateral Amputee')) "
        strSQL += " ) or ( "
        ' Second exclusion: both a left and a right foot amputee diagnosis before the period end.
        ' AND binds tighter than OR, so this reads as (left code and right code) or (left SNOMED
        ' and right SNOMED); a left code paired with a right SNOMED id does not match.
        strSQL += " exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Left Foot Amputee'))"
        strSQL += " and exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Right Foot Amputee'))"
        strSQL += " or (exists (select * from visits, phys_exam_diagnosis where  visits.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Left Foot Amputee')) "
        strSQL += " and exists (select * from visits, phys_exam_diagnosis where  visits.visit_date < '" & dtpToDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Right Foot Amputee'))) "
        strSQL += " ) or ( "
        ' Third exclusion: gestational diabetes recorded on any visit, by code or SNOMED id, with
        ' no Resolved or Inactive status for it before the period start.
        strSQL += " (exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Gestational Diabetes'))"
        strSQL += " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Gestational Diabetes')))"
        strSQL += " and ((not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Gestational Diabetes'))"
        strSQL += " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name = 'Gestational Diabetes')))))"
        strSQL += ")"
        ' Holds only the exclusion predicate, from the opening parentheses through the closing one
        ' added just above.
        Dim strExclusion As String = strSQL.Substring(exclusionStart)
        ' Denominator exclusion pass; totalExcluded, passed last, is the count the rate later
        ' subtracts.
        ExecuteAndStratify(ObservationPopulationInclusion.DenominatorExclusion, strSelect, strSQL, measureStats, "Denominator Exceptions", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, totalExcluded)

        ' The denominator is taken from the Initial Population already on measureStats, and total
        ' is the divisor the rate starts from.
        CopyInitialPopToDenominator(measureStats, total)

        strSQL = ""
        ' The numerator pass is the Initial Population criteria plus the completed foot exam test.
        ' It removes excluded patients, which are also subtracted from the divisor of the rate.
        strSelect = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population"
        ' Repeats the Initial Population criteria so the numerator is a subset of that population.
        strSQL += " from visits, patient, cases, ethnicity "
        strSQL += " where visits.visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        strSQL += " and visits.patient_id = patient.patient_id "
        strSQL += " and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id "
        strSQL += " and patient.ethnicity_id *= ethnicity.ethnicity_id "
        strSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 18 "
        strSQL += " and dbo.GetAge(patient.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') < 75 "
        strSQL += " and ((exists (select * from visits, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes')))"
        strSQL += " or exists (select * from visits, phys_exam_diagnosis where visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis.visit_id and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes'))))"
        strSQL += " and not exists (select * from visits, phys_exam_diagnosis_status, diagnostic_codes where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and phys_exam_diagnosis_status.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes')))"
        strSQL += " and not exists (select * from visits, phys_exam_diagnosis_status where visits.visit_date < '" & dtpFromDate.Value.ToShortDateString & "' and visits.patient_id = patient.patient_id and visits.visit_id = phys_exam_diagnosis_status.visit_id and phys_exam_diagnosis_status.status in ('Resolved','Inactive') and ltrim(rtrim(str(phys_exam_diagnosis_status.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes'))))"
        strSQL += " and ( "
        strSQL += " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
        strSQL += " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and ltrim(rtrim(str(snomed_visit_type_id))) in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))))"
        strSQL += " ) "
        strSQL += " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        strSQL += " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        strSQL += " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' The visit must carry a quality measures row whose three foot exam fields each hold the
        ' exact code shown; a null or any other value in one field fails the whole test.
        strSQL += " and exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and foot_exam_sensory = '134388005' and foot_exam_pulse = '91161007' and foot_exam_visual = '401191002') "
        ' Negates the exclusion text captured earlier, so a change to the exclusion block also
        ' changes this numerator.
        strSQL += " and not (" & strExclusion & ") "
        ' Numerator pass; idNumerator, passed last, becomes the dividend of the rate.
        ExecuteAndStratify(ObservationPopulationInclusion.PopulationMeasurePerformed, strSelect, strSQL, measureStats, "Numerator Population", 1, Me.dtpFromDate.Value.ToShortDateString, Me.dtpToDate.Value.ToShortDateString, False, idNumerator)

        ' Guards against division by zero or a negative divisor; when it fails, rate keeps its
        ' default of 0. Example: numerator 30, total 100, excluded 10 and populationComplete 0
        ' give a divisor of 90 and a rate of 30 / 90 rounded to 0.33.
        If (total - totalExcluded - populationComplete) > 0 Then
            ' Integer division with / yields a Double in Visual Basic, rounded here to two places
            ' before it is stored in the Decimal.
            rate = System.Math.Round(idNumerator / (total - totalExcluded - populationComplete), 2)
        End If
        ' A new list holding a single rate replaces any PerformanceRate already on the stats
        ' object.
        measureStats.PerformanceRate = New ArrayList
        measureStats.PerformanceRate.Add(rate)

        ' Adds the filled stats object to the form's QualityMeasures collection alongside the
        ' other measures.
        QualityMeasures.Add(measureStats)

        ' Writes the measure's counts and rate for aggregate reporting, using the string forms of
        ' the measure numbers.
        InsertMetric(NQMeasure, callID, soNumber, total, idNumerator, totalExcluded, idDenominatorExcept, uniqueValues, rate)

        Return True

    End Function

#End Region

End Class
