' Builds per-patient data entries for quality measures 147 and 165 by querying visit, exam and
' charge tables and turning each stored code into a QDACreator struct. Each method takes the
' patient object, the database patient id and a section number, and runs only the branch for that
' section. Every branch follows the same path. It queries visit data through ExecuteReader on
' gDBConnection2, resolves the code's value set from codes..cqm_value_sets, and fills a struct.
' LookupCodeSets then completes the struct's code system and description, and the struct is added
' to the measure's PatientDataSection. Date limits come straight from the form's dtpFromDate and
' dtpToDate pickers.
Imports melralin.solutions.chirowrite.qrdabuilder
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports melralin.solutions.globals.swglobals
Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "CMS147"

    ''' <summary>
    ''' Adds the measure 147 entries for one section of one patient. Only sections 1, 4 and 6 run
    ''' queries, so any other section number returns without adding data.
    ''' </summary>
    Private Sub CMS147_QRDA1(ByRef Patient As QDACreator.CatIPatient, PatientId As Integer, SectionType As Integer)

        Dim procedurePerformed As QDACreator.ProcedurePerformedStruct
        Dim encounterPerformed As QDACreator.EncounterPerformedStruct
        Dim patientExamFinding As QDACreator.PatientExamFindingStruct
        Dim interventionOrder As QDACreator.InterventionOrderStruct
        Dim patientCharacterObs As QDACreator.PatientCharacterObsStruct
        Dim diagnosisActive As QDACreator.DiagnosisActiveStruct
        Dim riskCategory As QDACreator.RiskCategoryStruct
        Dim communication As QDACreator.CommPatientToProvider
        Dim sSQL As String
        Dim visitDate As String
        Dim vaccinationCode As String
        Dim vaccinationValueSet As String
        Dim provisioningValueSet As String
        ' Every Add in this method goes to entry 7 of the patient's measure list.
        Dim qumstats As QDACreator.CatIQualityMeasureStats = Patient.QMList(7)
        ' One reader variable serves every query in turn. Each reader is closed before the next
        ' ExecuteReader call, so the same connection can carry the following query.
        Dim rdr As SqlClient.SqlDataReader

        ' The structs are created once here. The single-entry branches fill them directly, while
        ' the section 6 loop makes a new encounter struct for each row.
        procedurePerformed = New QDACreator.ProcedurePerformedStruct
        encounterPerformed = New QDACreator.EncounterPerformedStruct
        patientExamFinding = New QDACreator.PatientExamFindingStruct
        interventionOrder = New QDACreator.InterventionOrderStruct
        patientCharacterObs = New QDACreator.PatientCharacterObsStruct
        diagnosisActive = New QDACreator.DiagnosisActiveStruct
        riskCategory = New QDACreator.RiskCategoryStruct
        communication = New QDACreator.CommPatientToProvider

        Select Case SectionType

            Case 1

                ' Section 1 finds influenza entries recorded on visits inside the selected range.
                ' BETWEEN is inclusive, so a visit on the From or To date counts. The dates are
                ' sent as the current culture's short date text, so the server must read that
                ' format.
                sSQL = "select visit_date, influenza_code "
                sSQL = sSQL & " from visits, phys_exam_quality_measures where visits.patient_id = " & PatientId.ToString
                sSQL = sSQL & " and visits.visit_id = phys_exam_quality_measures.visit_id  "
                sSQL = sSQL & " and influenza_code is not null and influenza_code != '' "
                sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sSQL = sSQL & " order by visit_date"

                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                ' Only the first row is read, and with the ascending sort that is the earliest
                ' visit in the range; later influenza entries are ignored. If no row comes back,
                ' visitDate and vaccinationCode keep their default Nothing values.
                If rdr.Read Then

                    visitDate = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    vaccinationCode = sNullToEmpty(rdr.Item("influenza_code")).ToString

                End If

                rdr.Close()

                ' Finds which measure 147 value set the stored code belongs to. Single quotes are
                ' doubled so that a code containing one stays inside the SQL literal. Rows whose
                ' code_system is 'SOP' are left out. Only the first match is read, so a code
                ' listed in several value sets takes whichever row the server returns first.
                sSQL = "select value_set_name from codes..cqm_value_sets where cms_id = 147 and code = '" & Replace(vaccinationCode, "'", "''") & "' and code_system != 'SOP' "

                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                If rdr.Read Then

                    vaccinationValueSet = sNullToEmpty(rdr.Item("value_set_name"))

                End If

                rdr.Close()

                ' The value set decides the entry type. A vaccination procedure becomes a
                ' procedure with equal start and end dates, and a previous receipt becomes a
                ' patient-to-provider communication with only a start date. A name not listed adds
                ' nothing, and so does no name at all.
                Select Case vaccinationValueSet

                    Case "Influenza Vaccine"

                    Case "Influenza Vaccination"

                        procedurePerformed.StartDt = visitDate
                        procedurePerformed.EndDt = visitDate
                        procedurePerformed.Code = vaccinationCode
                        ' LookupCodeSets receives the measure number, the code and the struct's
                        ' code system, name, description and value set fields, so the entry added
                        ' next carries whatever those fields hold after the call.
                        LookupCodeSets(147, procedurePerformed.Code, procedurePerformed.CodeSystem, procedurePerformed.CodeSystemName, procedurePerformed.Description, procedurePerformed.ValueSet)
                        qumstats.PatientDataSection.Add(procedurePerformed)

                    Case "Previous Receipt of Influenza Vaccine"

                        communication.StartDt = visitDate
                        communication.Code = vaccinationCode
                        LookupCodeSets(147, communication.Code, communication.CodeSystem, communication.CodeSystemName, communication.Description, communication.ValueSet)
                        qumstats.PatientDataSection.Add(communication)

                End Select

            Case 2

            Case 3

            Case 4

                ' Section 4 repeats the section 1 steps for influenza_exclusion_code. It takes the
                ' earliest non-empty exclusion in the date range, then resolves its value set
                ' under measure 147.
                sSQL = "select visit_date, influenza_exclusion_code "
                sSQL = sSQL & " from visits, phys_exam_quality_measures where visits.patient_id = " & PatientId.ToString
                sSQL = sSQL & " and visits.visit_id = phys_exam_quality_measures.visit_id "
                sSQL = sSQL & " and influenza_exclusion_code is not null and influenza_exclusion_code != '' "
                sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sSQL = sSQL & " order by visit_date"

                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                If rdr.Read Then

                    visitDate = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    vaccinationCode = sNullToEmpty(rdr.Item("influenza_exclusion_code")).ToString

                End If

                rdr.Close()

                sSQL = "select value_set_name from codes..cqm_value_sets where cms_id = 147 and code = '" & Replace(vaccinationCode, "'", "''") & "' and code_system != 'SOP' "

                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                If rdr.Read Then

                    vaccinationValueSet = sNullToEmpty(rdr.Item("value_set_name"))

                End If

                rdr.Close()

                Select Case vaccinationValueSet

                    ' A declined vaccination is reported as a communication, in the same shape as
                    ' a previous receipt in section 1.
                    Case "Influenza Vaccination Declined"

                        communication.StartDt = visitDate
                        communication.Code = vaccinationCode
                        LookupCodeSets(147, communication.Code, communication.CodeSystem, communication.CodeSystemName, communication.Description, communication.ValueSet)
                        qumstats.PatientDataSection.Add(communication)

                    ' Reason codes produce a negated procedure. The procedure code fields are
                    ' blanked, NotPerformed is set, and the stored code goes into the reason
                    ' fields, which the lookup then completes.
                    Case "Patient Reason", "Medical Reason", "System Reason"

                        procedurePerformed.Code = ""
                        procedurePerformed.CodeSystem = ""
                        procedurePerformed.CodeSystemName = ""
                        procedurePerformed.Description = ""
                        procedurePerformed.StartDt = visitDate
                        procedurePerformed.EndDt = visitDate
                        procedurePerformed.ReasonCode = vaccinationCode
                        procedurePerformed.NotPerformed = True
                        LookupCodeSets(147, procedurePerformed.ReasonCode, procedurePerformed.ReasonCodeSystem, procedurePerformed.ReasonCodeSystemName, procedurePerformed.ReasonDisplayName, provisioningValueSet)
                        qumstats.PatientDataSection.Add(procedurePerformed)

                End Select

            Case 5

            Case 6

                ' Section 6 lists every charge in the date range whose CPT code belongs to one of
                ' the five listed encounter value sets for measure 147. A visit with two
                ' qualifying charges returns two rows, and each row is handled on its own.
                sSQL = "select visits.visit_date, cpt_codes.cpt_code from visits, phys_exam_charges, cpt_codes where visits.patient_id = " & PatientId.ToString
                sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sSQL = sSQL & " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 147 and value_set_name in ('Office Visit','Outpatient Consultation','Care Services in Long-Term Residential Facility','Home Healthcare Services','Patient Provider Interaction'))"

                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                While rdr.Read

                    ' A new struct is created for each row, so every encounter starts with empty
                    ' fields before its date and code are set.
                    encounterPerformed = New QDACreator.EncounterPerformedStruct

                    encounterPerformed.StartDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    encounterPerformed.EndDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    encounterPerformed.Code = sNullToEmpty(rdr.Item("cpt_code")).ToString

                    LookupCodeSets(147, encounterPerformed.Code, encounterPerformed.CodeSystem, encounterPerformed.CodeSystemName, encounterPerformed.Description, encounterPerformed.ValueSet)
                    ' EncounterInList is given the visit date, the patient and the resolved value
                    ' set. The encounter is added only when that call returns False.
                    If Not EncounterInList(dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString, Patient, encounterPerformed.ValueSet) Then
                        qumstats.PatientDataSection.Add(encounterPerformed)
                    End If

                    LookupCodeSets(147, encounterPerformed.Code, encounterPerformed.CodeSystem, encounterPerformed.CodeSystemName, encounterPerformed.Description, encounterPerformed.ValueSet, encounterPerformed.ValueSet)
                    If Not EncounterInList(dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString, Patient, encounterPerformed.ValueSet) Then
                        qumstats.PatientDataSection.Add(encounterPerformed)
                    End If

                End While

                rdr.Close()

        End Select

    End Sub

#End Region

#Region "CMS165"

    ''' <summary>
    ''' Adds the measure 165 entries for one section of one patient, all to entry 8 of the patient's
    ''' measure list. Only sections 1, 3 and 6 run queries; any other number adds nothing.
    ''' </summary>
    Private Sub CMS165_QRDA1(ByRef Patient As QDACreator.CatIPatient, PatientId As Integer, SectionType As Integer)

        Dim procedurePerformed As QDACreator.ProcedurePerformedStruct
        Dim encounterPerformed As QDACreator.EncounterPerformedStruct
        Dim patientExamFinding As QDACreator.PatientExamFindingStruct
        Dim interventionPerformed As QDACreator.InterventionPerformedStruct
        Dim patientExamPerformed As QDACreator.PatientExamPerformedStruct
        Dim diagnosisActive As QDACreator.DiagnosisActiveStruct
        Dim sSQL As String
        Dim visitDate As String
        Dim diagnosisDate As String
        Dim provisioningCode As String
        Dim provisioningValueSet As String
        Dim rdr As SqlClient.SqlDataReader
        ' Starts at zero and counts the diagnosis rows read in section 3. Only its zero value is
        ' ever tested.
        Dim count As Integer
        Dim qumstats As QDACreator.CatIQualityMeasureStats = Patient.QMList(8)
        ' Stays False until section 6 adds its first diagnosis, then stays True for the rest of
        ' the call.
        Dim bOnlyOneDiagnosis As Boolean

        procedurePerformed = New QDACreator.ProcedurePerformedStruct
        encounterPerformed = New QDACreator.EncounterPerformedStruct
        patientExamPerformed = New QDACreator.PatientExamPerformedStruct
        interventionPerformed = New QDACreator.InterventionPerformedStruct
        diagnosisActive = New QDACreator.DiagnosisActiveStruct
        patientExamFinding = New QDACreator.PatientExamFindingStruct

        Select Case SectionType

            Case 1

                ' Section 1 reports the most recent blood pressure only when both parts are under
                ' 140 and 90 and the visit falls in the date range. The subquery finds the latest
                ' visit, with no date limit, whose two parts are both numeric. The outer filters
                ' then drop it if it lies outside the range or either part is too high. Example: a
                ' latest reading of 138/88 inside the range yields one row. A reading of 142/85,
                ' or 138/88 dated before From, yields none, and no earlier in-range reading is
                ' used in its place.
                sSQL = "select visit_date, phy_exam_vital_men_post.vital_bp_part1, phy_exam_vital_men_post.vital_bp_part2 "
                sSQL = sSQL & " from visits, phy_exam_vital_men_post where patient_id = " & PatientId.ToString
                sSQL = sSQL & " and visits.visit_id = phy_exam_vital_men_post.visit_id  "
                sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sSQL = sSQL & " and visit_date = (select max(visit_date) " &
                                                    "from visits v2, phy_exam_vital_men_post " &
                                                    "where v2.patient_id = " & PatientId.ToString &
                                                        " and v2.visit_id = phy_exam_vital_men_post.visit_id" &
                                                        " and isnumeric(phy_exam_vital_men_post.vital_bp_part1) = 1" &
                                                        " and isnumeric(phy_exam_vital_men_post.vital_bp_part2) = 1) " &
                                                "and convert(int,vital_bp_part1) < 140 " &
                                                "and convert(int,vital_bp_part2) < 90 " &
                                                "and phy_exam_vital_men_post.vital_bp_part1 is not null " &
                                                "and phy_exam_vital_men_post.vital_bp_part2 is not null"
                sSQL = sSQL & " order by visit_date desc"
                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                ' Only the first row is read, so if several readings share the latest date, just
                ' one pair is reported. Each reading becomes two findings on the same date, in
                ' mmHg: vital_bp_part1 under code 8480-6 and vital_bp_part2 under 8462-4.
                If rdr.Read Then

                    patientExamFinding.StartDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    patientExamFinding.EndDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    patientExamFinding.Code = "8480-6"
                    patientExamFinding.Value = sNullToEmpty(rdr.Item("vital_bp_part1"))
                    patientExamFinding.ValueUnits = "mmHg"
                    LookupCodeSets(165, patientExamFinding.Code, patientExamFinding.CodeSystem, patientExamFinding.CodeSystemName, patientExamFinding.Description, patientExamFinding.ValueSet)
                    qumstats.PatientDataSection.Add(patientExamFinding)

                    'reset the patientExamFinding struct for the next vital found
                    patientExamFinding = New QDACreator.PatientExamFindingStruct
                    patientExamFinding.StartDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    patientExamFinding.EndDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    patientExamFinding.Code = "8462-4"
                    patientExamFinding.Value = sNullToEmpty(rdr.Item("vital_bp_part2"))
                    patientExamFinding.ValueUnits = "mmHg"
                    LookupCodeSets(165, patientExamFinding.Code, patientExamFinding.CodeSystem, patientExamFinding.CodeSystemName, patientExamFinding.Description, patientExamFinding.ValueSet)
                    qumstats.PatientDataSection.Add(patientExamFinding)

                End If

                rdr.Close()

            Case 2

            Case 3

                ' Section 3 collects Pregnancy, End Stage Renal Disease and Chronic Kidney Disease
                ' Stage 5 diagnoses from visits before the To date. There is no From limit, and
                ' the comparison is strict, so a visit dated exactly on the To date is left out.
                sSQL = "select visit_date, diagnostic_codes.code from visits, phys_exam_diagnosis, diagnostic_codes where patient_id = " & PatientId.ToString
                sSQL = sSQL & " and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id "
                sSQL = sSQL & " and visit_date < '" & dtpToDate.Value.ToShortDateString & "'"
                sSQL = sSQL & " and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Pregnancy','End Stage Renal Disease','Chronic Kidney Disease, Stage 5'))  "
                sSQL = sSQL & " order by visit_date "
                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                While rdr.Read

                    ' The first row fixes diagnosisDate to the earliest matching visit, and only
                    ' rows on that same date are added. Example: rows dated 3/1 Pregnancy, 3/1
                    ' ESRD and 5/2 CKD 5 add the two 3/1 diagnoses and skip the 5/2 one.
                    If count = 0 Then
                        diagnosisDate = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    End If

                    If diagnosisDate = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString Then

                        ' The same diagnosisActive struct is reused across rows, so its date and
                        ' code are assigned again and the lookup rerun before every Add.
                        diagnosisActive.StartDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                        diagnosisActive.Code = sNullToEmpty(rdr.Item("code"))
                        LookupCodeSets(165, diagnosisActive.Code, diagnosisActive.CodeSystem, diagnosisActive.CodeSystemName, diagnosisActive.Description, diagnosisActive.ValueSet)
                        qumstats.PatientDataSection.Add(diagnosisActive)

                    End If

                    count += 1
                End While

                rdr.Close()

                'collect the decline data
                sSQL = "select visit_date, blood_pressure_exclusion "
                ' Takes the earliest non-empty blood_pressure_exclusion before the To date, again
                ' with no From limit. Its measure 165 value set is then resolved the same way the
                ' measure 147 sections resolve theirs.
                sSQL = sSQL & " from visits, phys_exam_quality_measures where visits.patient_id = " & PatientId.ToString
                sSQL = sSQL & " and visits.visit_id = phys_exam_quality_measures.visit_id  "
                sSQL = sSQL & " and blood_pressure_exclusion is not null and blood_pressure_exclusion != '' "
                sSQL = sSQL & " and visit_date < '" & dtpToDate.Value.ToShortDateString & "'"
                sSQL = sSQL & " order by visit_date"
                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                If rdr.Read Then

                    visitDate = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    provisioningCode = sNullToEmpty(rdr.Item("blood_pressure_exclusion")).ToString

                End If

                rdr.Close()

                sSQL = "select value_set_name from codes..cqm_value_sets where cms_id = 165 and code = '" & Replace(provisioningCode, "'", "''") & "' and code_system != 'SOP' "
                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                If rdr.Read Then

                    provisioningValueSet = sNullToEmpty(rdr.Item("value_set_name"))

                End If

                rdr.Close()

                ' The value set picks the entry type. ESRD monthly services become an encounter,
                ' added only when EncounterInList returns False for that date and value set.
                ' Dialysis, transplant and vascular access codes become procedures, and dialysis
                ' education and related services become interventions. Anything else adds nothing.
                Select Case provisioningValueSet

                    Case "ESRD Monthly Outpatient Services" 'same as care services for valueset membership collection
                        encounterPerformed = New QDACreator.EncounterPerformedStruct
                        encounterPerformed.StartDt = visitDate
                        encounterPerformed.EndDt = visitDate
                        encounterPerformed.Code = provisioningCode
                        LookupCodeSets(165, encounterPerformed.Code, encounterPerformed.CodeSystem, encounterPerformed.CodeSystemName, encounterPerformed.Description, encounterPerformed.ValueSet)
                        If Not EncounterInList(visitDate, Patient, encounterPerformed.ValueSet) Then
                            qumstats.PatientDataSection.Add(encounterPerformed)
                        End If
                    Case "Dialysis Services", "Kidney Transplant", "Vascular Access for Dialysis"

                        procedurePerformed.StartDt = visitDate
                        procedurePerformed.EndDt = visitDate
                        procedurePerformed.Code = provisioningCode
                        LookupCodeSets(165, procedurePerformed.Code, procedurePerformed.CodeSystem, procedurePerformed.CodeSystemName, procedurePerformed.Description, procedurePerformed.ValueSet)
                        qumstats.PatientDataSection.Add(procedurePerformed)

                    Case "Dialysis Education", "Other Services Related to Dialysis"

                        interventionPerformed.StartDt = visitDate
                        interventionPerformed.EndDt = visitDate
                        interventionPerformed.Code = provisioningCode
                        LookupCodeSets(165, interventionPerformed.Code, interventionPerformed.CodeSystem, interventionPerformed.CodeSystemName, interventionPerformed.Description, interventionPerformed.ValueSet)
                        qumstats.PatientDataSection.Add(interventionPerformed)

                End Select

            Case 4

            Case 5

            Case 6

                ' Section 6 returns one row for each pairing of a qualifying charge and an
                ' Essential Hypertension diagnosis on the same visit within the range. A visit
                ' with two qualifying CPT codes and one hypertension code therefore yields two
                ' rows.
                sSQL = "select visits.visit_date, cpt_codes.cpt_code, diagnostic_codes.code from visits, phys_exam_charges, cpt_codes, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = " & PatientId.ToString
                sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sSQL = sSQL & " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))"
                sSQL = sSQL & " and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 165 and value_set_name in ('Essential Hypertension'))"
                sSQL = sSQL & " order by visit_date "
                rdr = ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                While rdr.Read

                    ' Only the first row, from the earliest qualifying visit, adds a diagnosis,
                    ' and bOnlyOneDiagnosis blocks the rest. In the two-row example, one diagnosis
                    ' is added.
                    If Not bOnlyOneDiagnosis Then

                        diagnosisActive = New QDACreator.DiagnosisActiveStruct
                        diagnosisActive.StartDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                        diagnosisActive.Code = sNullToEmpty(rdr.Item("code")).ToString
                        LookupCodeSets(165, diagnosisActive.Code, diagnosisActive.CodeSystem, diagnosisActive.CodeSystemName, diagnosisActive.Description, diagnosisActive.ValueSet)
                        qumstats.PatientDataSection.Add(diagnosisActive)

                        bOnlyOneDiagnosis = True

                    End If

                    ' Every row builds an encounter from its CPT code and adds it when
                    ' EncounterInList returns False for that date and value set. The two-row
                    ' example visit can therefore yield up to two encounters.
                    encounterPerformed = New QDACreator.EncounterPerformedStruct
                    encounterPerformed.StartDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    encounterPerformed.EndDt = dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString
                    encounterPerformed.Code = sNullToEmpty(rdr.Item("cpt_code")).ToString
                    LookupCodeSets(165, encounterPerformed.Code, encounterPerformed.CodeSystem, encounterPerformed.CodeSystemName, encounterPerformed.Description, encounterPerformed.ValueSet)
                    If Not EncounterInList(dtNullToEmpty(rdr.Item("visit_date")).ToShortDateString, Patient, encounterPerformed.ValueSet) Then
                        qumstats.PatientDataSection.Add(encounterPerformed)
                    End If

                End While

                rdr.Close()

        End Select

    End Sub

#End Region

End Class
