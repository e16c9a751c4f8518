Imports XAPI

Imports melralin.solutions.chirowrite.qrdabuilder
Imports melralin.solutions.swdbhelper.dbHelper
Imports melralin.solutions.globals.swglobals
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports Newtonsoft.Json.Bson
Imports System.Windows.Forms

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Handles one section of measure 68. SectionType 1 records the earliest in-range visit with
    ''' documented medications as a performed procedure. SectionType 4 records the earliest visit
    ''' with a positive medication exception code as a procedure marked not performed, with that
    ''' code as the reason. SectionType 6 adds every qualifying encounter. Cases 2, 3 and 5 have
    ''' empty bodies, and Visual Basic does not fall through, so those values add nothing.
    ''' </summary>
    Private Sub CMS68_QRDA1(ByRef Patient As QDACreator.CatIPatient, _
                            PatientId As Integer, _
                            SectionType As Integer)

        Dim Diagnosis As New QDACreator.DiagnosisActiveStruct
        Dim Intervention As New QDACreator.InterventionOrderStruct
        Dim Encounter As New QDACreator.EncounterPerformedStruct
        Dim Stats As New QDACreator.CatIQualityMeasureStats
        Dim Procedure As New QDACreator.ProcedurePerformedStruct
        Dim Exam As New QDACreator.PatientExamFindingStruct
        Dim sql As String
        Dim dr As SqlDataReader
        Dim LimitDate As Date
        Dim sCodeSystem As String = ""
        Dim sCodeSystem_Name As String = ""
        Dim sDescription As String = ""
        Dim sValueSet As String = ""
        Dim iExceptionCode As Long
        Dim Codes() As String

        ' The measure's entry is read by fixed position: 1 here, 2 for measure 69 and 3 for
        ' measure 123. QMList must already hold the entries in that order before any of these
        ' methods run.
        Stats = Patient.QMList.Item(1)

        Select Case SectionType

            Case 1      'MU3 Reporting

                ' The range ends come from ToShortDateString, so they are text in the current
                ' culture's short date format, and the server compares them inclusively with
                ' BETWEEN. Only visits that have a quality-measures row with non-empty
                ' documented_medications qualify.
                sql = "select visit_date, documented_medications from visits, phys_exam_quality_measures where patient_id = " & PatientId.ToString
                sql &= " and visits.visit_id = phys_exam_quality_measures.visit_id "
                sql &= " and documented_medications is not null and documented_medications != '' "
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sql &= " order by visit_date "
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                ' Only the first row is read, and the ascending order makes it the earliest visit.
                ' With qualifying visits on 5 January and 2 March, only 5 January is reported.
                If dr.Read Then
                    Procedure.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Procedure.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    ' The stored documented_medications value is itself used as the procedure
                    ' code. LookupCodeSets is given measure 68, that code and the procedure's
                    ' system, system name, description and value set fields to set.
                    Procedure.Code = sNullToEmpty(dr.Item("documented_medications")).ToString
                    LookupCodeSets(68, Procedure.Code, Procedure.CodeSystem, Procedure.CodeSystemName, _
                                        Procedure.Description, Procedure.ValueSet)
                    Stats.PatientDataSection.Add(Procedure)
                End If
                dr.Close()


            Case 2      'MU4

            Case 3

            Case 4      'MU5

                ' Rows qualify only when med_exception_code is present and greater than zero, so
                ' visits whose exception value is zero are ignored.
                sql = "select visit_date, med_exception_code from visits, phys_exam_quality_measures where patient_id = " & PatientId.ToString
                sql &= " and visits.visit_id = phys_exam_quality_measures.visit_id "
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sql &= " and med_exception_code is not null and med_exception_code > 0 "
                sql &= " order by visit_date "
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                If dr.Read Then
                    ' The procedure's code, system and value set are fixed rather than looked up.
                    ' NotPerformed = True reports that the documented-medications procedure was
                    ' not done, and the visit's exception code supplies the reason.
                    Procedure.Code = "428191000124101"
                    Procedure.CodeSystem = "2.16.840.1.113883.6.96"
                    Procedure.CodeSystemName = "SNOMEDCT"
                    Procedure.Description = "Procedure, Performed: Current Medications Documented SNMD (Code List: 2.16.840.1.113883.3.600.1.462)"
                    Procedure.ValueSet = "2.16.840.1.113883.3.600.1.462"
                    Procedure.NotPerformed = True

                    Procedure.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Procedure.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    ' The exception code is read as a Long and stored as its decimal text, which
                    ' then serves as the key for the reason lookup.
                    iExceptionCode = bigintNullToEmpty(dr.Item("med_exception_code"))
                    Procedure.ReasonCode = iExceptionCode.ToString
                    ' The reason's value set is written into the local sValueSet, which nothing
                    ' else reads. Procedure keeps the reason's code system, system name and
                    ' display name, and its own ValueSet remains the fixed one set above.
                    LookupCodeSets(68, Procedure.ReasonCode, Procedure.ReasonCodeSystem, _
                                          Procedure.ReasonCodeSystemName, Procedure.ReasonDisplayName, sValueSet)
                    Stats.PatientDataSection.Add(Procedure)
                End If
                dr.Close()

            Case 5

            Case 6  'Encounters

                'get the visits
                sql = "select visits.visit_date, cpt_codes.cpt_code from visits, phys_exam_charges, cpt_codes where visits.patient_id = " & PatientId.ToString
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                ' A visit qualifies once for each of its charges whose CPT code is in the
                ' measure's encounter value set in the codes database. A visit with two such
                ' charges therefore yields two rows.
                sql &= " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code"
                sql &= " in (select code from codes..cqm_value_sets where cms_id = 68 and value_set_name in ('Medications Encounter Code Set'))"
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                ' Unlike the single-row sections, this loop handles every row. A fresh struct is
                ' created per row, so each added encounter starts with no fields left over from
                ' the previous row.
                While dr.Read
                    Encounter = New QDACreator.EncounterPerformedStruct
                    Encounter.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Encounter.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Encounter.Code = sNullToEmpty(dr.Item("cpt_code")).ToString
                    LookupCodeSets(68, Encounter.Code, Encounter.CodeSystem, Encounter.CodeSystemName, _
                                       Encounter.Description, Encounter.ValueSet)
                    ' The same date and value set can arrive from several charges or from other
                    ' measures' encounter sections. The encounter is added only when
                    ' EncounterInList returns False for them.
                    If Not EncounterInList(dtNullToEmpty(dr.Item("visit_date")).ToShortDateString, Patient, Encounter.ValueSet) Then _
                       Stats.PatientDataSection.Add(Encounter)
                End While
                dr.Close()

        End Select

    End Sub

    ''' <summary>
    ''' Handles one section of measure 69. SectionType 1 reports the most recent in-range BMI
    ''' reading, plus an intervention when an action was recorded. SectionType 3 reports the
    ''' earliest pregnancy diagnosis, and SectionType 6 adds qualifying encounters. The empty Case
    ''' 2, 4 and 5 bodies do not fall through, so those values add nothing.
    ''' </summary>
    Private Sub CMS69_QRDA1(ByRef Patient As QDACreator.CatIPatient, _
                           PatientId As Integer, _
                           SectionType As Integer)

        Dim Diagnosis As New QDACreator.DiagnosisActiveStruct
        Dim Intervention As New QDACreator.InterventionOrderStruct
        Dim Encounter As New QDACreator.EncounterPerformedStruct
        Dim Stats As New QDACreator.CatIQualityMeasureStats
        Dim Procedure As New QDACreator.ProcedurePerformedStruct
        Dim Exam As New QDACreator.PatientExamFindingStruct
        Dim sql As String
        Dim dr As SqlDataReader
        Dim LimitDate As Date
        Dim sCodeSystem As String = ""
        Dim sCodeSystem_Name As String = ""
        Dim sDescription As String = ""
        Dim sValueSet As String = ""

        Stats = Patient.QMList.Item(2)

        Select Case SectionType

            Case 1      'MU3 Reporting

                ' The query joins the vital-signs table and the quality-measures table to the
                ' visit. Only visits with a non-empty vital_bmi_score qualify, and the newest
                ' comes first.
                sql = "select visit_date, phy_exam_vital_men_post.vital_bmi_score, bmi_action_code from visits, phy_exam_vital_men_post, phys_exam_quality_measures where patient_id = " & PatientId.ToString
                sql &= " and visits.visit_id = phys_exam_quality_measures.visit_id and visits.visit_id = phy_exam_vital_men_post.visit_id "
                sql &= " and phy_exam_vital_men_post.vital_bmi_score is not null and phy_exam_vital_men_post.vital_bmi_score != '' "
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sql &= " order by visit_date desc"
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                ' Reading just one row of a descending list reports the latest BMI. With readings
                ' on 5 January and 2 March, only 2 March is reported.
                If dr.Read Then
                    Exam.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Exam.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    ' The exam code is fixed rather than read from the row. The stored score
                    ' becomes the exam value as text, with units kg/m2.
                    Exam.Code = "39156-5"
                    Exam.Value = sNullToEmpty(dr.Item("vital_bmi_score"))
                    Exam.ValueUnits = "kg/m2"
                    LookupCodeSets(69, Exam.Code, Exam.CodeSystem, Exam.CodeSystemName, _
                                       Exam.Description, Exam.ValueSet)
                    Stats.PatientDataSection.Add(Exam)
                    ' The intervention is recorded only when the same visit row has a non-empty
                    ' bmi_action_code. It uses that visit's date and the action code as its code.
                    If Not sNullToEmpty(dr.Item("bmi_action_code")) = "" Then
                        Intervention.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                        Intervention.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                        Intervention.Code = sNullToEmpty(dr.Item("bmi_action_code"))
                        LookupCodeSets(69, Intervention.Code, Intervention.CodeSystem, Intervention.CodeSystemName, _
                                           Intervention.Description, Intervention.ValueSet)
                        Stats.PatientDataSection.Add(Intervention)
                    End If
                End If
                dr.Close()

            ' An empty Case body ends the Select, so SectionType 2 does not run the Case 3 query
            ' below.
            Case 2      'MU4
            Case 3

                ' Matches visit diagnoses whose code is in measure 69's 'Pregnancy Dx' value set,
                ' oldest first.
                sql = "select visit_date, diagnostic_codes.code from visits, phys_exam_diagnosis, diagnostic_codes where patient_id = " & PatientId.ToString
                sql &= " and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id "
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sql &= " and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('Pregnancy Dx'))  "
                sql &= " order by visit_date "
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                ' Only the earliest matching diagnosis is added. It carries a start date but no
                ' end date.
                If dr.Read Then
                    Diagnosis.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Diagnosis.Code = sNullToEmpty(dr.Item("code")).ToString
                    LookupCodeSets(69, Diagnosis.Code, Diagnosis.CodeSystem, Diagnosis.CodeSystemName, _
                                       Diagnosis.Description, Diagnosis.ValueSet)
                    Stats.PatientDataSection.Add(Diagnosis)
                End If
                dr.Close()

            Case 4      'MU5
            Case 5
            Case 6  'Encounters

                'get the visits
                sql = "select visits.visit_date, cpt_codes.cpt_code from visits, phys_exam_charges, cpt_codes where visits.patient_id = " & PatientId.ToString
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sql &= " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code"
                ' Same encounter selection as measure 68, except that codes are drawn from measure
                ' 69's 'BMI Encounter Code Set'.
                sql &= " in (select code from codes..cqm_value_sets where cms_id = 69 and value_set_name in ('BMI Encounter Code Set'))"
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                While dr.Read
                    Encounter = New QDACreator.EncounterPerformedStruct
                    Encounter.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Encounter.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Encounter.Code = sNullToEmpty(dr.Item("cpt_code")).ToString
                    LookupCodeSets(69, Encounter.Code, Encounter.CodeSystem, Encounter.CodeSystemName, _
                                       Encounter.Description, Encounter.ValueSet)
                    ' EncounterInList is given this measure's value set, so a date added under
                    ' measure 68's value set does not by itself block this one.
                    If Not EncounterInList(dtNullToEmpty(dr.Item("visit_date")).ToShortDateString, Patient, Encounter.ValueSet) Then _
                       Stats.PatientDataSection.Add(Encounter)
                End While
                dr.Close()

        End Select

    End Sub

    '*********************************************************************************************************************
    'CMS123 Foot Exam for Patients with Diabetes

    Private Sub CMS123_QRDA1(ByRef Patient As QDACreator.CatIPatient, _
                            PatientId As Integer, _
                            SectionType As Integer)

        ' Measure 123 sections: SectionType 1 reports three foot exam findings from the latest
        ' complete exam, and SectionType 3 reports the exclusion diagnoses recorded on the
        ' earliest matching date. SectionType 6 reports one diabetes diagnosis along with the
        ' qualifying encounters. The empty Case 2, 4 and 5 bodies add nothing.
        Dim Diagnosis As New QDACreator.DiagnosisActiveStruct
        Dim Intervention As New QDACreator.InterventionOrderStruct
        Dim Encounter As New QDACreator.EncounterPerformedStruct
        Dim Stats As New QDACreator.CatIQualityMeasureStats
        Dim Procedure As New QDACreator.ProcedurePerformedStruct
        Dim Exam As New QDACreator.PatientExamPerformedStruct
        Dim sql As String
        Dim dr As SqlDataReader
        Dim LimitDate As Date
        Dim sCodeSystem As String = ""
        Dim sCodeSystem_Name As String = ""
        Dim sDescription As String = ""
        Dim sValueSet As String = ""
        Dim FoundDx As Boolean
        Dim Counter As Integer
        Dim AssessmentDate As String

        ' Counter starts at zero and FoundDx starts False on each call. Case 3 and Case 6 rely on
        ' those starting values.
        Stats = Patient.QMList.Item(3)

        Select Case SectionType

            Case 1      'MU3 Reporting

                ' A visit qualifies only when all three foot exam columns are non-empty. The
                ' descending order puts the latest such visit first, and only that one is read.
                sql = "select visit_date, foot_exam_visual, foot_exam_sensory, foot_exam_pulse from visits, phys_exam_quality_measures where patient_id = " & PatientId.ToString
                sql &= " and visits.visit_id = phys_exam_quality_measures.visit_id  "
                sql &= " and foot_exam_visual is not null and foot_exam_visual != '' "
                sql &= " and foot_exam_sensory is not null and foot_exam_sensory != '' "
                sql &= " and foot_exam_pulse is not null and foot_exam_pulse != '' "
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sql &= " order by visit_date desc"
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                If dr.Read Then
                    Exam.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Exam.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    ' Each foot exam column holds a code that is looked up under measure 123. One
                    ' visit therefore produces three separate exam records that share the same
                    ' date.
                    Exam.Code = sNullToEmpty(dr.Item("foot_exam_visual"))
                    LookupCodeSets(123, Exam.Code, Exam.CodeSystem, Exam.CodeSystemName, _
                                       Exam.Description, Exam.ValueSet)
                    Stats.PatientDataSection.Add(Exam)
                    ' A new struct is created before the sensory and pulse findings, so each
                    ' starts from empty fields and its lookup results cannot mix with the previous
                    ' finding's.
                    Exam = New QDACreator.PatientExamPerformedStruct
                    Exam.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Exam.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Exam.Code = sNullToEmpty(dr.Item("foot_exam_sensory"))
                    LookupCodeSets(123, Exam.Code, Exam.CodeSystem, Exam.CodeSystemName, _
                                       Exam.Description, Exam.ValueSet)
                    Stats.PatientDataSection.Add(Exam)
                    Exam = New QDACreator.PatientExamPerformedStruct
                    Exam.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Exam.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Exam.Code = sNullToEmpty(dr.Item("foot_exam_pulse"))
                    LookupCodeSets(123, Exam.Code, Exam.CodeSystem, Exam.CodeSystemName, _
                                       Exam.Description, Exam.ValueSet)
                    Stats.PatientDataSection.Add(Exam)
                End If
                dr.Close()

            Case 2      'MU4
            Case 3

                sql = "select visit_date, diagnostic_codes.code from visits, phys_exam_diagnosis, diagnostic_codes where patient_id = " & PatientId.ToString
                sql &= " and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id "
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                ' Matches amputation and gestational diabetes diagnoses from measure 123's value
                ' sets, ordered by ascending date so the earliest comes first.
                sql &= " and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Bilateral Amputee','Left Foot Amputee','Right Foot Amputee','Gestational Diabetes'))  "
                sql &= " order by visit_date "
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                While dr.Read
                    ' The first row fixes AssessmentDate, and each row is then added only if its
                    ' date matches it. With rows dated 1 March, 1 March and 10 April, the two 1
                    ' March diagnoses are added and the April one is skipped. Counter grows on
                    ' every row, so the date is set only once.
                    If Counter = 0 Then AssessmentDate = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    If AssessmentDate = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString Then
                        Diagnosis.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                        Diagnosis.Code = sNullToEmpty(dr.Item("code"))
                        LookupCodeSets(123, Diagnosis.Code, Diagnosis.CodeSystem, Diagnosis.CodeSystemName, _
                                           Diagnosis.Description, Diagnosis.ValueSet)
                        Stats.PatientDataSection.Add(Diagnosis)
                    End If
                    Counter += 1
                End While
                dr.Close()

            Case 4      'MU5
            Case 5
            Case 6  'Encounters

                'need to do both here - because an encounter for diabetes will be needed to calculate the denominator
                'we will only display the encounter in cqm-viewer - denominator will be determined using a calculation rule.
                'this should be recorded and made available for the CQM Data Input upload to do the denominator calc.
                'because we will not resend - storing for data calcs to use it - could help have those values in the data
                'calc report for this if it is available...

                'get the visits for diagnosis
                'add the Diabetes diagnosis to the list (if available)

                sql = "select visits.visit_date, cpt_codes.cpt_code, diagnostic_codes.code" _
                    & " from visits, phys_exam_charges, cpt_codes, phys_exam_diagnosis, diagnostic_codes where visits.patient_id = " & PatientId.ToString
                sql &= " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sql &= " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code"
                sql &= " in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Office Visit','Face-to-Face Interaction','Annual Wellness Visit','Home Healthcare Services','Preventive Care Services - Established Office Visit, 18 and Up','Preventive Care Services-Initial Office Visit, 18 and Up'))"
                ' The joins require the same visit to carry both a qualifying encounter charge and
                ' a Diabetes diagnosis. Each row pairs one such charge with one such diagnosis, so
                ' a visit with two of each yields four rows.
                sql &= " and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 123 and value_set_name in ('Diabetes'))"
                dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
                While dr.Read
                    ' FoundDx lets only the first row's diagnosis be added, whatever the number of
                    ' rows. The query has no ORDER BY, so which visit's diabetes code is reported
                    ' depends on the order the server returns the rows.
                    If Not FoundDx Then
                        Diagnosis = New QDACreator.DiagnosisActiveStruct
                        Diagnosis.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                        Diagnosis.Code = sNullToEmpty(dr.Item("code")).ToString
                        LookupCodeSets(123, Diagnosis.Code, Diagnosis.CodeSystem, Diagnosis.CodeSystemName, _
                                           Diagnosis.Description, Diagnosis.ValueSet)
                        Stats.PatientDataSection.Add(Diagnosis)
                        FoundDx = True
                    End If

                    ' An encounter is built for every row, including the row that supplied the
                    ' diagnosis. Repeats of the same visit from the join are handled by the
                    ' EncounterInList check below.
                    Encounter = New QDACreator.EncounterPerformedStruct
                    Encounter.StartDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Encounter.EndDt = dtNullToEmpty(dr.Item("visit_date")).ToShortDateString
                    Encounter.Code = sNullToEmpty(dr.Item("cpt_code")).ToString
                    LookupCodeSets(123, Encounter.Code, Encounter.CodeSystem, Encounter.CodeSystemName, _
                                       Encounter.Description, Encounter.ValueSet)
                    ' A visit whose date and value set EncounterInList reports is not added again.
                    ' This matters most here, where a single visit can appear in several rows.
                    If Not EncounterInList(dtNullToEmpty(dr.Item("visit_date")).ToShortDateString, Patient, Encounter.ValueSet) Then _
                       Stats.PatientDataSection.Add(Encounter)
                End While
                dr.Close()

        End Select

    End Sub


End Class
