' Builds QRDA1 data entries for one patient under three quality measures, 127, 138 and 139, from
' visit, quality-measure, medical history, diagnosis and charge tables inside the form's From/To
' date range. Each method takes its measure's stats object from Patient.QMList by a fixed position
' and runs the queries for the requested section number. Each qualifying row becomes a typed entry
' whose code system, description and value set come from LookupCodeSets, and the entry is appended
' to that object's PatientDataSection. All queries use dbHelper.ExecuteReader on
' swglobals.gDBConnection2, and each reader is closed before the next query opens. Sections 2, 3
' and 5 add nothing in all three methods, and section 4 adds nothing for measure 127.
Imports melralin.solutions.globals
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.chirowrite.qrdabuilder

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Adds measure 127 entries to the stats object at QMList position 4. Section 1 turns the
    ''' earliest coded visit in the period into one entry whose type depends on the code's value
    ''' set, and section 6 adds one encounter per qualifying charge. The date range is read from the
    ''' form's dtpFromDate and dtpToDate pickers, so they must hold the intended period before this
    ''' runs.
    ''' </summary>
    Private Sub CMS127_QRDA1(ByRef Patient As QDACreator.CatIPatient, ByVal PatientId As Integer, ByVal SectionType As Integer)
        Dim drePatient As System.Data.SqlClient.SqlDataReader, strSql As String
        Dim procedurecode As String, valueset As String, valuedate As String
        ' DirectCast throws InvalidCastException if the item at this position is not a
        ' CatIQualityMeasureStats; everything added below goes into its PatientDataSection.
        Dim measurestats As QDACreator.CatIQualityMeasureStats = DirectCast(Patient.QMList.Item(4), QDACreator.CatIQualityMeasureStats)
        Dim encounterperformed As QDACreator.EncounterPerformedStruct
        Dim riskcategory As QDACreator.RiskCategoryStruct
        Dim procedureperform As QDACreator.ProcedurePerformedStruct
        Dim medicationadmin As QDACreator.MedicationAdministeredStruct


        ' Each entry starts as a fresh instance, so the single branch taken in section 1 fills an
        ' entry with no leftover fields.
        procedureperform = New QDACreator.ProcedurePerformedStruct
        riskcategory = New QDACreator.RiskCategoryStruct
        medicationadmin = New QDACreator.MedicationAdministeredStruct
        encounterperformed = New QDACreator.EncounterPerformedStruct

        Select Case SectionType
            Case 1
                ''''''''''''''''1.	No Risk Asessment Section''''''''''''
                strSql = "select pneumonia_code, visit_date from visits, phys_exam_quality_measures where patient_id = " & PatientId.ToString & _
                " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " and visits.visit_id = phys_exam_quality_measures.visit_id " & _
                " and pneumonia_code is not null and pneumonia_code > 0 " & _
                " order by visit_date "
                ' BETWEEN makes the range inclusive at both ends, and ToShortDateString writes the
                ' dates in the current culture's short date pattern, which the database must read
                ' as a date. Because the query orders by visit_date, the single Read below returns
                ' the earliest coded visit.
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                ' Only the first row is used. With no row, the locals stay Nothing, and VB string
                ' comparison treats Nothing as equal to "", so none of the branches below fires.
                If drePatient.Read Then
                    procedurecode = bigintNullToEmpty(drePatient.Item("pneumonia_code")).ToString.Trim
                    valuedate = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                End If
                drePatient.Close()
                ' Rows whose code_system is 'SOP' are left out. If several value sets hold the
                ' same code, only the first row returned is read, and without an ORDER BY the
                ' database decides which name that is.
                strSql = "select value_set_name from codes..cqm_value_sets where cms_id = 127 and code = '" & procedurecode & "' and code_system != 'SOP' "
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                If drePatient.Read Then
                    valueset = sNullToEmpty(drePatient.Item("value_set_name"))
                End If
                drePatient.Close()
                ' The value set name decides what kind of entry the code becomes.
                ' "Pneumococcal Vaccine" becomes a medication administered, "Pneumococcal
                ' Vaccine Administered" becomes a procedure performed, and any other name
                ' becomes a risk category. The names are compared as exact, case-sensitive
                ' strings against the table text. A patient without a code in the period adds
                ' nothing.
                If valueset = "Pneumococcal Vaccine" Then
                    With medicationadmin
                        .StartDt = valuedate
                        .EndDt = valuedate
                        .Code = procedurecode
                        ' LookupCodeSets is given the measure id, the code and the entry's
                        ' CodeSystem, CodeSystemName, Description and ValueSet fields to fill;
                        ' every entry in this file is completed this way.
                        LookupCodeSets(127, .Code, .CodeSystem, .CodeSystemName, .Description, .ValueSet)
                    End With
                    measurestats.PatientDataSection.Add(medicationadmin)
                ElseIf valueset = "Pneumococcal Vaccine Administered" Then
                    With procedureperform
                        .StartDt = valuedate
                        .EndDt = valuedate
                        .Code = procedurecode
                        LookupCodeSets(127, .Code, .CodeSystem, .CodeSystemName, .Description, .ValueSet)
                    End With
                    measurestats.PatientDataSection.Add(procedureperform)
                ElseIf procedurecode <> "" Then
                    With riskcategory
                        .EndDt = valuedate
                        .StartDt = valuedate
                        .Code = procedurecode
                        LookupCodeSets(127, .Code, .CodeSystem, .CodeSystemName, .Description, .ValueSet)
                    End With
                    measurestats.PatientDataSection.Add(riskcategory)
                End If
            Case 2
                ''''''''''''''2.	Denominator Section'''''''''''
            Case 3
                ''''''''''''''3.	Denominator Exclusions Section'''''''''''
            Case 4
                ''''''''''''''4.	Denominator Exceptions Section'''''''''''
            Case 5
                ''''''''''''''5.	Numerator Section  '''''''''''
            Case 6
                ''''''''''''''6.	Initial Population Section + Measure Population Section'''''''''''
                strSql = "select visits.visit_date, cpt_codes.cpt_code from visits, phys_exam_charges, cpt_codes where visits.patient_id = " & PatientId.ToString & _
                " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 127 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))"
                ' Joins each visit in the period to its charges and their CPT codes, keeping only
                ' codes in one of six encounter value sets for measure 127. A visit with several
                ' qualifying charges gives one row per charge.
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                Do While drePatient.Read
                    ' A new struct per row keeps the previous row's code system, description and
                    ' value set from carrying over.
                    encounterperformed = New QDACreator.EncounterPerformedStruct
                    encounterperformed.StartDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                    encounterperformed.EndDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                    encounterperformed.Code = sNullToEmpty(drePatient.Item("cpt_code"))
                    ' The ValueSet filled here is what the duplicate check on the next line uses,
                    ' so the lookup must come first.
                    LookupCodeSets(127, encounterperformed.Code, encounterperformed.CodeSystem, encounterperformed.CodeSystemName, encounterperformed.Description, encounterperformed.ValueSet)
                    ' The encounter is added only when EncounterInList returns False for this
                    ' visit date, patient and value set. Example: a visit with two Office Visit
                    ' charges yields two rows with the same date and value set; if EncounterInList
                    ' finds the first once it is recorded, the second is skipped.
                    If Not EncounterInList(dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString, Patient, encounterperformed.ValueSet) Then
                        measurestats.PatientDataSection.Add(encounterperformed)
                    End If
                Loop
                drePatient.Close()
            Case Else
                ''''''''''''''Nothing to Do''''''''''''''
        End Select

    End Sub
    ''' <summary>
    ''' Adds measure 138 entries to the stats object at QMList position 5. Section 1 records a
    ''' patient characteristic from the medical history and, depending on the visit's tobacco
    ''' intervention code, a medication administered or medication order entry. Section 4 records up
    ''' to one limited-life-expectancy diagnosis and up to one tobacco exception, and section 6 adds
    ''' encounters per qualifying charge.
    ''' </summary>
    Private Sub CMS138_QRDA1(ByRef Patient As QDACreator.CatIPatient, ByVal PatientId As Integer, ByVal SectionType As Integer)
        Dim drePatient As System.Data.SqlClient.SqlDataReader, strSql As String
        Dim valuedate As String, tobacoocode As String, valueset As String
        Dim measurestats As QDACreator.CatIQualityMeasureStats = DirectCast(Patient.QMList.Item(5), QDACreator.CatIQualityMeasureStats)
        Dim patientcharacterobs As QDACreator.PatientCharacterObsStruct
        Dim encounterperformed As QDACreator.EncounterPerformedStruct
        Dim riskcategory As QDACreator.RiskCategoryStruct
        Dim procedureperform As QDACreator.ProcedurePerformedStruct
        Dim medicationadmin As QDACreator.MedicationAdministeredStruct
        Dim interventionord As QDACreator.InterventionOrderStruct
        Dim medicationorder As QDACreator.MedicationOrderStruct
        Dim diagnosisactive As QDACreator.DiagnosisActiveStruct
        Dim patientexamfind As QDACreator.PatientExamFindingStruct

        procedureperform = New QDACreator.ProcedurePerformedStruct
        encounterperformed = New QDACreator.EncounterPerformedStruct
        patientexamfind = New QDACreator.PatientExamFindingStruct
        interventionord = New QDACreator.InterventionOrderStruct
        patientcharacterobs = New QDACreator.PatientCharacterObsStruct
        diagnosisactive = New QDACreator.DiagnosisActiveStruct
        riskcategory = New QDACreator.RiskCategoryStruct
        medicationadmin = New QDACreator.MedicationAdministeredStruct
        medicationorder = New QDACreator.MedicationOrderStruct

        Select Case SectionType
            Case 1
                ''''''''''''''''1.	No Risk Asessment Section''''''''''''
                strSql = "select visit_date, medicalhistory.snomed_ct_id, tobacco_intervention_code " & _
                " from visits, phys_exam_quality_measures, medicalhistory where visits.patient_id = " & PatientId.ToString & _
                " and visits.visit_id = phys_exam_quality_measures.visit_id and visits.case_id = medicalhistory.case_id " & _
                " and medicalhistory.snomed_ct_id is not null and medicalhistory.snomed_ct_id > 0 " & _
                " and tobacco_intervention_code is not null and tobacco_intervention_code != '' " & _
                " and visit_date between '" & dtpFromDate.Value.AddMonths(-24).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " order by visit_date"
                ' The search starts 24 months before the From date: AddMonths(-24) on the first of
                ' a month begins the range on the first of that month two years earlier, while the
                ' To date is unchanged. The join goes through case_id, and a visit qualifies only
                ' with both a positive snomed_ct_id and a non-empty tobacco_intervention_code.
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                If drePatient.Read Then
                    ' The characteristic gets only a start date; its date and the intervention
                    ' code are kept in valuedate and tobacoocode for the query and the entry that
                    ' follow.
                    patientcharacterobs.StartDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                    patientcharacterobs.Code = bigintNullToEmpty(drePatient.Item("snomed_ct_id")).ToString.Trim
                    valuedate = patientcharacterobs.StartDt
                    tobacoocode = sNullToEmpty(drePatient.Item("tobacco_intervention_code"))
                    LookupCodeSets(138, patientcharacterobs.Code, patientcharacterobs.CodeSystem, patientcharacterobs.CodeSystemName, patientcharacterobs.Description, patientcharacterobs.ValueSet)
                    measurestats.PatientDataSection.Add(patientcharacterobs)
                End If
                drePatient.Close()
                ' Single quotes in the code are doubled so it fits inside the quoted SQL literal;
                ' a code ab'c is sent as 'ab''c'.
                strSql = "select value_set_name from codes..cqm_value_sets where cms_id = 138 and code = '" & Replace(tobacoocode, "'", "''") & "' and code_system != 'SOP' "
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                If drePatient.Read Then
                    valueset = sNullToEmpty(drePatient.Item("value_set_name"))
                End If
                drePatient.Close()
                ' Only these two value set names create an entry; a code in any other value set
                ' adds nothing, whereas measure 127 falls back to a risk category. Counseling is
                ' recorded as medication administered and pharmacotherapy as a medication order,
                ' both dated on the visit.
                If valueset = "Tobacco Use Cessation Counseling" Then
                    With medicationadmin
                        .StartDt = valuedate
                        .EndDt = valuedate
                        .Code = tobacoocode
                        LookupCodeSets(138, .Code, .CodeSystem, .CodeSystemName, .Description, .ValueSet)
                    End With
                    measurestats.PatientDataSection.Add(medicationadmin)
                ElseIf valueset = "Tobacco Use Cessation Pharmacotherapy" Then
                    With medicationorder
                        .EndDt = valuedate
                        .StartDt = valuedate
                        .Code = tobacoocode
                        LookupCodeSets(138, .Code, .CodeSystem, .CodeSystemName, .Description, .ValueSet)
                    End With
                    measurestats.PatientDataSection.Add(medicationorder)
                End If
            Case 2
                ''''''''''''''2.	Denominator Section'''''''''''
            Case 3
                ''''''''''''''3.	Denominator Exclusions Section'''''''''''
            Case 4
                ''''''''''''''4.	Denominator Exceptions Section'''''''''''
                strSql = "select visit_date, snomed_ct_id from visits, phys_exam_diagnosis where patient_id = " & PatientId.ToString & _
                " and visits.visit_id = phys_exam_diagnosis.visit_id " & _
                " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " and phys_exam_diagnosis.snomed_ct_id is not null" & _
                " and ltrim(rtrim(str(phys_exam_diagnosis.snomed_ct_id))) in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Limited Life Expectancy'))  " & _
                " order by visit_date "
                ' STR turns the numeric snomed_ct_id into padded text, and LTRIM/RTRIM strip the
                ' padding so it can match the text codes in cqm_value_sets. Only the earliest
                ' matching visit becomes an entry, and this query has no 24-month lookback.
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                If drePatient.Read Then
                    diagnosisactive.StartDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                    diagnosisactive.Code = bigintNullToEmpty(drePatient.Item("snomed_ct_id")).ToString
                    LookupCodeSets(138, diagnosisactive.Code, diagnosisactive.CodeSystem, diagnosisactive.CodeSystemName, diagnosisactive.Description, diagnosisactive.ValueSet)
                    measurestats.PatientDataSection.Add(diagnosisactive)
                End If
                drePatient.Close()

                ' The exception check is independent of the diagnosis check, so a patient can get
                ' both entries, one or none. It uses the 24-month lookback, and the earliest
                ' non-empty tobacco_exception_code becomes a risk category entry.
                strSql = "select visit_date, tobacco_exception_code " & _
                " from visits, phys_exam_quality_measures where visits.patient_id = " & PatientId.ToString & _
                " and visits.visit_id = phys_exam_quality_measures.visit_id " & _
                " and tobacco_exception_code is not null and tobacco_exception_code != '' " & _
                " and visit_date between '" & dtpFromDate.Value.AddMonths(-24).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " order by visit_date"
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                If drePatient.Read Then
                    With riskcategory
                        .EndDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                        .StartDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                        .Code = sNullToEmpty(drePatient.Item("tobacco_exception_code"))
                        LookupCodeSets(138, .Code, .CodeSystem, .CodeSystemName, .Description, .ValueSet)
                    End With
                    measurestats.PatientDataSection.Add(riskcategory)
                End If
                drePatient.Close()
            Case 5
                ''''''''''''''5.	Numerator Section  '''''''''''
            Case 6
                ''''''''''''''6.	Initial Population Section + Measure Population Section'''''''''''
                strSql = "select visits.visit_date, cpt_codes.cpt_code from visits, phys_exam_charges, cpt_codes where visits.patient_id = " & PatientId.ToString & _
                " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 138 and value_set_name in ('Psych Visit - Diagnostic Evaluation','Psych Visit - Psychotherapy','Psychoanalysis','Health & Behavioral Assessment - Individual','Health and Behavioral Assessment - Initial','Office Visit','Occupational Therapy Evaluation','Ophthalmological Services'))"
                ' This is the same charge-based encounter search as for measure 127, filtered on
                ' eight value sets for measure 138.
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                Do While drePatient.Read
                    encounterperformed = New QDACreator.EncounterPerformedStruct
                    encounterperformed.StartDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                    encounterperformed.EndDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                    encounterperformed.Code = sNullToEmpty(drePatient.Item("cpt_code")).ToString
                    LookupCodeSets(138, encounterperformed.Code, encounterperformed.CodeSystem, encounterperformed.CodeSystemName, encounterperformed.Description, encounterperformed.ValueSet)
                    ' Duplicates are skipped by the same EncounterInList rule as in CMS127_QRDA1.
                    If Not EncounterInList(dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString, Patient, encounterperformed.ValueSet) Then
                        measurestats.PatientDataSection.Add(encounterperformed)
                    End If
                Loop
                drePatient.Close()
            Case Else
                ''''''''''''''Nothing to Do''''''''''''''
        End Select
    End Sub
    ''' <summary>
    ''' Adds measure 139 entries to the stats object at QMList position 6. Section 1 records the
    ''' earliest visit flagged with a fall assessment and section 4 the earliest visit with a fall
    ''' exception code, both as risk category entries. Section 6 adds one encounter per qualifying
    ''' charge.
    ''' </summary>
    Private Sub CMS139_QRDA1(ByRef Patient As QDACreator.CatIPatient, ByVal PatientId As Integer, ByVal SectionType As Integer)
        Dim drePatient As System.Data.SqlClient.SqlDataReader, strSql As String
        Dim measurestats As QDACreator.CatIQualityMeasureStats = DirectCast(Patient.QMList.Item(6), QDACreator.CatIQualityMeasureStats)
        Dim patientcharacterobs As QDACreator.PatientCharacterObsStruct
        Dim patientexamfind As QDACreator.PatientExamFindingStruct
        Dim encounterperformed As QDACreator.EncounterPerformedStruct
        Dim riskcategory As QDACreator.RiskCategoryStruct
        Dim procedureperform As QDACreator.ProcedurePerformedStruct
        Dim interventionord As QDACreator.InterventionOrderStruct
        Dim diagnosisactive As QDACreator.DiagnosisActiveStruct

        procedureperform = New QDACreator.ProcedurePerformedStruct
        encounterperformed = New QDACreator.EncounterPerformedStruct
        patientexamfind = New QDACreator.PatientExamFindingStruct
        interventionord = New QDACreator.InterventionOrderStruct
        patientcharacterobs = New QDACreator.PatientCharacterObsStruct
        diagnosisactive = New QDACreator.DiagnosisActiveStruct
        riskcategory = New QDACreator.RiskCategoryStruct


        Select Case SectionType
            Case 1
                ''''''''''''''''1.	No Risk Asessment Section''''''''''''
                strSql = "select visit_date, fall_assessment_today " & _
                " from visits, phys_exam_quality_measures where visits.patient_id = " & PatientId.ToString & _
                " and visits.visit_id = phys_exam_quality_measures.visit_id  " & _
                " and fall_assessment_today = 'Y' " & _
                " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " order by visit_date"
                ' fall_assessment_today must be exactly 'Y'; any other value, including NULL,
                ' leaves the visit out.
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                If drePatient.Read Then
                    With riskcategory
                        .EndDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                        .StartDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                        ' The code is a fixed literal, so every assessed patient gets the same
                        ' code, and LookupCodeSets supplies the rest for measure 139.
                        .Code = "73830-2"
                        LookupCodeSets(139, .Code, .CodeSystem, .CodeSystemName, .Description, .ValueSet)
                    End With
                    measurestats.PatientDataSection.Add(riskcategory)
                End If
                drePatient.Close()
            Case 2
                ''''''''''''''2.	Denominator Section'''''''''''
            Case 3
                ''''''''''''''3.	Denominator Exclusions Section'''''''''''
            Case 4
                ''''''''''''''4.	Denominator Exceptions Section'''''''''''
                strSql = "select visit_date, fall_exception_code " & _
                " from visits, phys_exam_quality_measures where visits.patient_id = " & PatientId.ToString & _
                " and visits.visit_id = phys_exam_quality_measures.visit_id " & _
                " and fall_exception_code is not null and fall_exception_code > 0 " & _
                " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " order by visit_date"
                ' The query above drops exception codes that are NULL, zero or negative, and the
                ' earliest remaining visit becomes the only exception entry. Unlike measure 138,
                ' there is no 24-month lookback.
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                If drePatient.Read Then
                    With riskcategory
                        .EndDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                        .StartDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                        ' The bigint is converted to text with ToString before LookupCodeSets sees
                        ' it.
                        .Code = bigintNullToEmpty(drePatient.Item("fall_exception_code")).ToString
                        LookupCodeSets(139, .Code, .CodeSystem, .CodeSystemName, .Description, .ValueSet)
                    End With
                    measurestats.PatientDataSection.Add(riskcategory)
                End If
                drePatient.Close()
            Case 5
                ''''''''''''''5.	Numerator Section  '''''''''''
            Case 6
                ''''''''''''''6.	Initial Population Section + Measure Population Section'''''''''''
                strSql = "select visits.visit_date, cpt_codes.cpt_code from visits, phys_exam_charges, cpt_codes where visits.patient_id = " & PatientId.ToString & _
                " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 139 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up','Nursing Facility Visit','Care Services in Long-Term Residential Facility','Preventive Care Services-Individual Counseling'))"
                ' Nine encounter value sets qualify: the six from measure 127 plus nursing
                ' facility, long-term residential care and individual preventive counseling
                ' visits.
                drePatient = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, strSql)
                Do While drePatient.Read
                    encounterperformed = New QDACreator.EncounterPerformedStruct
                    encounterperformed.StartDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                    encounterperformed.EndDt = dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString
                    encounterperformed.Code = sNullToEmpty(drePatient.Item("cpt_code")).ToString
                    LookupCodeSets(139, encounterperformed.Code, encounterperformed.CodeSystem, encounterperformed.CodeSystemName, encounterperformed.Description, encounterperformed.ValueSet)
                    ' As in the other methods, the entry is skipped when EncounterInList returns
                    ' True.
                    If Not EncounterInList(dtNullToEmpty(drePatient.Item("visit_date")).ToShortDateString, Patient, encounterperformed.ValueSet) Then
                        measurestats.PatientDataSection.Add(encounterperformed)
                    End If
                Loop
                drePatient.Close()
            Case Else
                ''''''''''''''Nothing to Do''''''''''''''
        End Select
    End Sub
End Class
