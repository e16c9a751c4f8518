' Builds patient data elements for the low back pain imaging measure (CMS 166) and fills the
' quality-metrics grid. CMS166_QRDA1 queries visits in the dtpFromDate to dtpToDate range and
' appends diagnosis, diagnostic study and encounter entries to one measure entry's
' PatientDataSection. LookupCodeSets and GetCodeSystem fill in each entry's code system OID,
' description and value set. EncounterInList and DiagnosticStudyInList keep repeated rows out. On
' the grid side, LoadGrid creates the style that InsertHeader needs, and NQF_0013 computes counts
' in one SQL batch and passes them to InsertMetric as a grid row.
Imports melralin.solutions.globals
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.chirowrite.qrdabuilder
Imports melralin.solutions.chirowrite.qrdabuilder.QDACreator
Imports Melralin.Solutions.swWindowControls.swCollections
Imports System.Xml
Imports System.Xml.XPath

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "CMS - PC2.166 Use of Imaging Studies for Low Back Pain - QRDAT1"

    ''' <summary>
    ''' Adds data elements for one section to the patient's measure entry. Only SectionType 3 and 6
    ''' have bodies; VB Select Case does not fall through, so 1, 2, 4 and 5 do nothing. Studies and
    ''' encounters are checked for duplicates before they are added. Diagnoses are not checked, so
    ''' calling this twice for a section adds its diagnosis again.
    ''' </summary>
    Private Sub CMS166_QRDA1(ByRef Patient As CatIPatient, ByVal PatientId As Integer, ByVal SectionType As Integer)

        Dim sSQL As String
        Dim bDiagnosisInList As Boolean
        Dim clsDiagnosisActivity As DiagnosisActiveStruct
        Dim clsDiagnosticStudy As DiagnosticStudyStruct
        Dim oRs As SqlClient.SqlDataReader
        Dim clsEncounterPerformed As EncounterPerformedStruct
        Dim clsInterventionOrder As InterventionOrderStruct
        Dim clsQM As CatIQualityMeasureStats
        Dim clsPatientCharacterObsOrdered As PatientCharacterObsStruct
        Dim clsPatientExamFinding As PatientExamFindingStruct
        Dim clsProcedurePerformed As ProcedurePerformedStruct
        Dim clsRiskCategoryAssessment As RiskCategoryStruct
        Dim clsCommPatientToProvider As CommPatientToProvider

        clsProcedurePerformed = Nothing
        clsEncounterPerformed = Nothing
        clsPatientExamFinding = Nothing
        clsInterventionOrder = Nothing
        clsPatientCharacterObsOrdered = Nothing
        clsDiagnosisActivity = Nothing
        clsRiskCategoryAssessment = Nothing
        clsCommPatientToProvider = Nothing
        clsDiagnosticStudy = Nothing

        ' The entry at index 9 of QMList is used for every element built below.
        clsQM = Patient.QMList.Item(9)

        Select Case SectionType
            Case 1
            Case 2
            Case 3

                ' Finds exclusion diagnoses: visits in range whose diagnosis code falls in one of
                ' the four named value sets for measure 166. The date bounds are sent as the
                ' current culture's short date text, so the database must be able to read that
                ' format.
                sSQL = "select visit_date, diagnostic_codes.code from visits, phys_exam_diagnosis, diagnostic_codes where patient_id = " & PatientId.ToString
                sSQL = sSQL & " and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id "
                sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
                sSQL = sSQL & " and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('All Cancer','Trauma','IV Drug Abuse','Neurologic impairment'))  "
                sSQL = sSQL & " order by visit_date "

                oRs = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSQL)
                ' Only the earliest match is recorded, because the query orders by visit_date and
                ' only one row is read. With no match, nothing is added.
                If oRs.Read Then
                    clsDiagnosisActivity.StartDt = dtNullToEmpty(oRs.Item("visit_date")).ToShortDateString
                    clsDiagnosisActivity.Code = sNullToEmpty(oRs.Item("code")).ToString
                    ' Fills code system OID, code system name, description and value set in place.
                    ' A field with no lookup match keeps its earlier value.
                    LookupCodeSets(166, clsDiagnosisActivity.Code, clsDiagnosisActivity.CodeSystem, clsDiagnosisActivity.CodeSystemName, clsDiagnosisActivity.Description, clsDiagnosisActivity.ValueSet)
                    clsQM.PatientDataSection.Add(clsDiagnosisActivity)
                End If
                oRs.Close()

            Case 4
            Case 5
            Case 6

                '-- "Encounter at  Medium Risk (back pain)"
                sSQL = "select visits.visit_date, cpt_codes.cpt_code, diagnostic_codes.code, phys_exam_quality_measures.imaging_study_code " & _
                "from visits, phys_exam_charges, cpt_codes, phys_exam_diagnosis, diagnostic_codes, phys_exam_quality_measures " & _
                "where visits.patient_id = " & PatientId.ToString & _
                " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                " and visits.visit_id = phys_exam_charges.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id " & _
                " and visits.visit_id = phys_exam_diagnosis.visit_id and phys_exam_diagnosis.diagnostic_id = diagnostic_codes.diagnostic_id " & _
                " and visits.visit_id *= phys_exam_quality_measures.visit_id " & _
                " and cpt_code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('Office Visit','Face-to-Face Interaction'))" & _
                " and diagnostic_codes.code in (select code from codes..cqm_value_sets where cms_id = 166 and value_set_name in ('Low Back Pain'))"

                ' Each row pairs a qualifying office or face-to-face charge in range with a low
                ' back pain diagnosis on the same visit, so a visit with two such charges yields
                ' two rows. The quality-measures table is outer-joined, so imaging_study_code is
                ' null for visits without a row there. This query has no ORDER BY.
                oRs = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                Do While oRs.Read
                    ' bDiagnosisInList starts False, so only the first row returned produces the
                    ' diagnosis element; later rows add only studies and encounters. Without an
                    ' ORDER BY, which visit supplies that diagnosis depends on the server's row
                    ' order.
                    If Not bDiagnosisInList Then
                        clsDiagnosisActivity = Nothing
                        clsDiagnosisActivity.StartDt = dtNullToEmpty(oRs.Item("visit_date")).ToShortDateString
                        clsDiagnosisActivity.Code = sNullToEmpty(oRs.Item("code")).ToString
                        LookupCodeSets(166, clsDiagnosisActivity.Code, clsDiagnosisActivity.CodeSystem, clsDiagnosisActivity.CodeSystemName, clsDiagnosisActivity.Description, clsDiagnosisActivity.ValueSet)
                        clsQM.PatientDataSection.Add(clsDiagnosisActivity)
                        bDiagnosisInList = True
                    End If

                    ' Column 3 is imaging_study_code, and it must be both non-null and non-empty
                    ' before a study is built. The study uses the visit date as its start and end.
                    ' It is skipped when this measure already holds a study with the same date
                    ' text and code; for example, two rows for one visit with the same imaging
                    ' code add a single study.
                    If Not oRs.IsDBNull(3) Then
                        If Not sNullToEmpty(oRs.Item("imaging_study_code")) = "" Then
                            clsDiagnosticStudy = Nothing
                            clsDiagnosticStudy.StartDt = dtNullToEmpty(oRs.Item("visit_date")).ToShortDateString
                            clsDiagnosticStudy.EndDt = dtNullToEmpty(oRs.Item("visit_date")).ToShortDateString
                            clsDiagnosticStudy.Code = sNullToEmpty(oRs.Item("imaging_study_code")).ToString
                            LookupCodeSets(166, clsDiagnosticStudy.Code, clsDiagnosticStudy.CodeSystem, clsDiagnosticStudy.CodeSystemName, clsDiagnosticStudy.Description, clsDiagnosticStudy.ValueSet)
                            If Not DiagnosticStudyInList(clsDiagnosticStudy.StartDt, clsDiagnosticStudy.Code, clsQM) Then
                                clsQM.PatientDataSection.Add(clsDiagnosticStudy)
                            End If
                        End If
                    End If

                    ' Builds one encounter per row, coded from the CPT code. It is added unless
                    ' some measure of the patient already has an encounter with the same date text
                    ' and value set OID. So two charges on one visit that resolve to the same
                    ' value set give one encounter, while charges in different value sets give
                    ' two.
                    clsEncounterPerformed = Nothing
                    clsEncounterPerformed.StartDt = dtNullToEmpty(oRs.Item("visit_date")).ToShortDateString
                    clsEncounterPerformed.EndDt = dtNullToEmpty(oRs.Item("visit_date")).ToShortDateString
                    clsEncounterPerformed.Code = sNullToEmpty(oRs.Item("cpt_code")).ToString
                    LookupCodeSets(166, clsEncounterPerformed.Code, clsEncounterPerformed.CodeSystem, clsEncounterPerformed.CodeSystemName, clsEncounterPerformed.Description, clsEncounterPerformed.ValueSet)
                    If Not EncounterInList(dtNullToEmpty(oRs.Item("visit_date")).ToShortDateString, Patient, clsEncounterPerformed.ValueSet) Then
                        clsQM.PatientDataSection.Add(clsEncounterPerformed)
                    End If

                Loop
                ' The reader must be closed before gDBConnection2 can run another command.
                oRs.Close()

        End Select

    End Sub

    ''' <summary>
    ''' Searches encounters across every measure entry of the patient, not just one, so an encounter
    ''' already recorded for another measure blocks a repeat here. A match needs equal StartDt text
    ''' and equal value set; the code itself is not compared. Returns False when nothing matches,
    ''' including when the lists are empty.
    ''' </summary>
    Private Function EncounterInList(ByVal VisitDate As String, ByRef Patient As CatIPatient, ByRef ValueSet As String) As Boolean

        Dim i As Integer
        Dim clsEncounterPerformed As EncounterPerformedStruct
        Dim clsQM As CatIQualityMeasureStats

        For Each clsQM In Patient.QMList
            For i = 0 To clsQM.PatientDataSection.Count - 1
                If TypeOf clsQM.PatientDataSection.Item(i) Is EncounterPerformedStruct Then
                    clsEncounterPerformed = clsQM.PatientDataSection.Item(i)
                    If clsEncounterPerformed.StartDt = VisitDate And clsEncounterPerformed.ValueSet = ValueSet Then
                        Return True
                    End If
                End If
            Next
        Next

        Return False

    End Function

    ''' <summary>
    ''' Returns True when the measure already holds a diagnostic study with the same StartDt
    ''' text and Code.
    ''' </summary>
    Private Function DiagnosticStudyInList(ByVal StartDt As String, ByVal Code As String, ByVal QM As CatIQualityMeasureStats) As Boolean

        Dim i As Integer
        Dim clsDiagnosticStudy As DiagnosticStudyStruct

        ' Only DiagnosticStudyStruct entries are compared. The date is matched as text, so callers
        ' must format it with ToShortDateString as the stored entries are.
        For i = 0 To QM.PatientDataSection.Count - 1
            If TypeOf QM.PatientDataSection.Item(i) Is DiagnosticStudyStruct Then
                clsDiagnosticStudy = QM.PatientDataSection.Item(i)
                If clsDiagnosticStudy.StartDt = StartDt And clsDiagnosticStudy.Code = Code Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Overload with no exclusion: passing "" makes the full version skip its value-set filter.
    ''' </summary>
    Private Sub LookupCodeSets(ByVal CmsId As Integer, ByVal Code As String, ByRef CodeSystem As String, ByRef CodeSystemName As String, ByRef Description As String, ByRef ValueSet As String)
        LookupCodeSets(CmsId, Code, CodeSystem, CodeSystemName, Description, ValueSet, "")
    End Sub

    ''' <summary>
    ''' Resolves a code against measure CmsId's value-set rows and writes the results into the
    ''' caller's variables. Rows in the 'SOP' code system are left out, and a non-empty
    ''' ValueSetToNotInclude drops that one value-set OID. When a code belongs to several value
    ''' sets, only the first row read is used, and the query sets no order. With no row, all ByRef
    ''' outputs are left as they were.
    ''' </summary>
    Private Sub LookupCodeSets(ByVal CmsId As Integer, ByVal Code As String, ByRef CodeSystem As String, ByRef CodeSystemName As String, ByRef Description As String, ByRef ValueSet As String, ByVal ValueSetToNotInclude As String)

        Dim oRs As SqlClient.SqlDataReader
        Dim sSQL As String

        ' Single quotes in the code are doubled so it stays inside one string literal.
        sSQL = "select code_system, value_set_name,value_set_oid, Description from codes..cqm_value_sets where cms_id = " & CmsId.ToString & " and code = '" & Replace(Code, "'", "''") & "' and code_system != 'SOP'"

        If ValueSetToNotInclude <> "" Then
            sSQL = sSQL & " and value_set_oid != '" & Replace(ValueSetToNotInclude, "'", "''") & "'"
        End If

        ' Runs on gDBConnection4 while CMS166_QRDA1 still has a reader open on gDBConnection2. An
        ' ADO.NET connection with an open reader cannot run another command unless multiple active
        ' result sets are enabled.
        oRs = dbHelper.ExecuteReader(gDBConnection4, CommandType.Text, sSQL)
        If oRs.Read Then
            ' CodeSystem gets the OID for the name, while CodeSystemName keeps the raw name from
            ' the table.
            CodeSystem = GetCodeSystem(sNullToEmpty(oRs.Item("code_system")))
            CodeSystemName = sNullToEmpty(oRs.Item("code_system"))
            Description = sNullToEmpty(oRs.Item("description"))
            ValueSet = sNullToEmpty(oRs.Item("value_set_oid"))
        End If
        oRs.Close()

    End Sub

    ''' <summary>
    ''' Maps a code system name to its OID string by exact, case-sensitive comparison. Any other
    ''' name, including an empty one, returns "".
    ''' </summary>
    Private Function GetCodeSystem(ByVal CodeSystemName As String) As String

        If CodeSystemName = "HCPCS" Then
            Return "2.16.840.1.113883.6.285"
        ElseIf CodeSystemName = "RXNORM" Then
            Return "2.16.840.1.113883.6.88"
        ElseIf CodeSystemName = "CVX" Then
            Return "2.16.840.1.113883.12.292"
        ElseIf CodeSystemName = "CDT" Then
            Return "2.16.840.1.113883.6.13"
        ElseIf CodeSystemName = "LOINC" Then
            Return "2.16.840.1.113883.6.1"
        ElseIf CodeSystemName = "AdministrativeSex" Then
            Return "2.16.840.1.113883.18.2"
        ElseIf CodeSystemName = "SOP" Then
            Return "2.16.840.1.113883.3.221.5"
        ElseIf CodeSystemName = "ICD9CM" Then
            Return "2.16.840.1.113883.6.103"
        ElseIf CodeSystemName = "SNOMEDCT" Then
            Return "2.16.840.1.113883.6.96"
        ElseIf CodeSystemName = "CDCREC" Then
            Return "2.16.840.1.113883.6.238"
        ElseIf CodeSystemName = "CPT" Then
            Return "2.16.840.1.113883.6.12"
        ElseIf CodeSystemName = "ICD10CM" Then
            Return "2.16.840.1.113883.6.90"
        Else
            Return ""
        End If

    End Function

    Private Sub pbExportMetrics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbExportMetrics.Click

        BuildQRDACat1()

    End Sub

    ''' <summary>
    ''' Sets the grid captions and creates the "Heading" style. InsertHeader looks that style up by
    ''' name, so this method must run first.
    ''' </summary>
    Private Sub LoadGrid()

        ' vbCrLf puts each caption on two lines, and AutoSizeRow(0) then makes the header row tall
        ' enough to show both.
        fgQualityMetrics.Cols(2).Caption = "Performance" & vbCrLf & "Met   "
        fgQualityMetrics.Cols(4).Caption = "Performance" & vbCrLf & "Rate"

        fgQualityMetrics.AutoSizeRow(0)

        fgQualityMetrics.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols

        fgQualityMetrics.Styles.Add("Heading")
        fgQualityMetrics.Styles.Item("Heading").BackColor = Color.LightSteelBlue

    End Sub

    ''' <summary>
    ''' Adds a section divider row. The padded text is assigned to the range covering columns 1 to
    ''' 7, and with merging allowed on the row it can display as one span. Column 0 is not part of
    ''' the range.
    ''' </summary>
    Private Sub InsertHeader(ByVal HeaderText As String)

        Dim oRow As C1.Win.C1FlexGrid.Row
        Dim cr As C1.Win.C1FlexGrid.CellRange

        oRow = fgQualityMetrics.Rows.Add
        oRow.AllowMerging = True
        cr = fgQualityMetrics.GetCellRange(oRow.Index, 1, oRow.Index, 7)
        cr.Data = "                                         ***************  " & HeaderText & "  ***************"
        oRow.Style = fgQualityMetrics.Styles("Heading")

    End Sub

    ''' <summary>
    ''' Appends one measure row: title plus CMS and NQF numbers in column 0, then the eligible, met
    ''' and excluded counts, and the rate in column 4.
    ''' </summary>
    Private Sub InsertMetric(ByVal MeasureTitle As String, ByVal CmsNo As String, ByVal NqfNo As String, ByVal Eligible As Integer, ByVal PerformanceMet As Integer, ByVal Excluded As Integer, ByVal PerformancecNotMet As Integer, ByVal ReportingRate As Decimal, ByVal PerformanceRate As Decimal)

        Dim oRow As C1.Win.C1FlexGrid.Row
        Dim bIntPercent As Boolean
        Dim sPR As String

        bIntPercent = False

        ' A PerformanceRate of -1 asks this method to compute the percentage. For example,
        ' Eligible 4 and PerformanceMet 3 give 75, whose text has no decimal point, so the cell
        ' shows the string "75.00". Zero eligible or zero met gives 0, shown as "0.00".
        If PerformanceRate = -1 Then
            If Eligible > 0 And PerformanceMet > 0 Then
                PerformanceRate = Math.Round((PerformanceMet / Eligible) * 100, 2)
            Else
                PerformanceRate = 0
            End If

            If PerformanceRate.ToString.IndexOf(".") = -1 Then
                sPR = PerformanceRate.ToString & ".00"
                bIntPercent = True
            End If
        End If

        oRow = fgQualityMetrics.Rows.Add
        oRow(0) = MeasureTitle & vbCrLf & "CMS No: " & CmsNo & ", NQF No: " & NqfNo
        oRow(1) = Eligible
        oRow(2) = PerformanceMet
        oRow(3) = Excluded
        ' In every other case, including rates passed in and computed rates with a fractional
        ' part, the cell gets PerformanceRate multiplied by 100.
        If bIntPercent Then
            oRow(4) = sPR
        Else
            oRow(4) = PerformanceRate * 100
        End If
        ' Resizes the row so the two-line title in column 0 fits.
        fgQualityMetrics.AutoSizeRow(oRow.Index)

    End Sub

    ''' <summary>
    ''' Runs the whole count in one server batch and copies its six result columns into the ByRef
    ''' outputs. It then adds a grid row through InsertMetric, with HeaderText as the title and
    ''' XMLText in the CMS number slot. It returns True even after an error.
    ''' </summary>
    Private Function NQF_0013(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean

        Dim sSQL As String
        Dim oRs As SqlClient.SqlDataReader

        sSQL = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nCount2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)"
        ' Excluded stays 0 and ReportingRate stays 100, because nothing later in the batch changes
        ' them.
        sSQL = sSQL & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
        ' The cursor selects eligible patients: visits in range with one of the listed codes, age
        ' 18 or more by dbo.GetAge at the start date, and attributed to the selected provider.
        ' Rows are grouped per patient, and a patient is kept when the joined rows number at least
        ' two.
        sSQL = sSQL & " declare nqf0013 cursor for "
        sSQL = sSQL & " select a.patient_id, count(*) "
        sSQL = sSQL & " from visits a, phys_exam_diagnosis b, diagnostic_codes c, patient d, cases e "
        sSQL = sSQL & " where a.visit_id = b.visit_id and b.diagnostic_id = c.diagnostic_id and "
        sSQL = sSQL & " c.code in ('401.0', '401.1', '401.9', '402.00', '402.01', '402.10', '402.11', '402.90', '402.91', '403.00', '403.01', '403.10', '403.11', '403.90', '403.91', '404.00', '404.01', '404.02', '404.03', '404.10', '404.11', '404.12', '404.13', '404.90', '404.91', '404.92', '404.93') "
        sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL = sSQL & " and a.patient_id = d.patient_id and dbo.GetAge(d.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 18 "
        sSQL = sSQL & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        ' A visit is attributed to the provider in any of three ways: a daily treatment row names
        ' that provider; its treatment rows have a null provider and the case provider matches; or
        ' it has no treatment rows and the case provider matches. The inner count repeats the same
        ' test.
        sSQL = sSQL & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL = sSQL & " group by a.patient_id having count(*) >= 2 "
        sSQL = sSQL & " open nqf0013 "
        sSQL = sSQL & " fetch next from nqf0013 into @nPatientId, @nCount2 "
        sSQL = sSQL & " while @@FETCH_STATUS = 0 "
        sSQL = sSQL & " begin "
        ' Every fetched patient counts as eligible. The patient also counts as met when at least
        ' one attributed visit in range has both blood pressure parts non-null and non-empty.
        sSQL = sSQL & "   select @nEligible = @nEligible + 1 "
        sSQL = sSQL & "   select @nCount = count(*) from visits a, phy_exam_vital_men_post b, cases e "
        sSQL = sSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sSQL = sSQL & "   and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL = sSQL & "   and vital_bp_part1 is not null and vital_bp_part1 != '' and vital_bp_part2 is not null and vital_bp_part2 != ''"
        sSQL = sSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sSQL = sSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL = sSQL & "   if @nCount > 0 select @nPerformanceMet = @nPerformanceMet + 1 "
        sSQL = sSQL & "   fetch next from nqf0013 into @nPatientId, @nCount2 "
        sSQL = sSQL & " end "
        sSQL = sSQL & " close nqf0013 deallocate nqf0013"
        sSQL = sSQL & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        ' Both counts must be non-zero before dividing; otherwise the rate stays 0, which also
        ' avoids dividing by zero.
        sSQL = sSQL & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL = sSQL & " begin"
        ' Copying the integer counters into decimal variables keeps the division from being
        ' integer division, which would turn 3/4 into 0. Worked values: 3 of 4 gives
        ' round(0.75,4)*100 = 75.00, and 2 of 3 gives 0.6667*100 = 66.67.
        sSQL = sSQL & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sSQL = sSQL & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL = sSQL & " end "
        sSQL = sSQL & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"

        Try
            oRs = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            ' With no row, the outputs keep their incoming values.
            If oRs.Read Then
                Eligible = intNullToEmpty(oRs.Item(0))
                PerformanceMet = intNullToEmpty(oRs.Item(1))
                Excluded = intNullToEmpty(oRs.Item(2))
                PerformancecNotMet = intNullToEmpty(oRs.Item(3))
                ReportingRate = oRs.GetDecimal(4)
                PerformanceRate = oRs.GetDecimal(5)
            End If
        Catch ex As Exception
            ' After an error, the outputs keep whatever values they held, and the grid row is
            ' still added below.
            MessageBox.Show(ex.ToString)
        Finally
            ' oRs is Nothing when ExecuteReader throws, so it is closed only if it was created.
            If oRs IsNot Nothing Then
                oRs.Close()
            End If
        End Try

        InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)

        Return True

    End Function


#End Region

End Class
