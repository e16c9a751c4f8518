' Fills the fgMeaningfulUse grid with per-measure statistics for the chosen provider when
' pbGetMetrics is clicked. The handler refuses to run without a provider, then picks one of two
' fixed measure lists from the cmbStage text and calls the matching MEASURE_ routines one after
' another. All calls share the same five local variables, and after each call the handler copies
' them into one grid row. The row a measure lands in is therefore fixed by its position in the
' sequence, not by its measure number. Stage 1 writes rows 1 to 18 and the other branch writes
' rows 1 to 22.
Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Declarations"

#End Region

    ''' <summary>
    ''' All work runs on the click, one measure routine at a time, each finishing before its row is
    ''' written and the next call begins. Nothing here catches exceptions, so an exception raised by
    ''' a MEASURE_ routine ends the handler. Rows already written keep their new values and later
    ''' rows keep what they held before.
    ''' </summary>
    Private Sub pbGetMetrics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbGetMetrics.Click

        ' These five locals are the only channel between the measure routines and the grid. They
        ' are declared once and reused by every call without being reset, so each grid cell
        ' receives whatever the variable holds right after the matching call.
        Dim sDenomExplainBypass As String
        Dim nNumerator As Integer
        ' Both explanation strings start empty, so the first call's arguments have a defined
        ' value; the integer and decimal locals start at zero by the language default.
        Dim sNumExplainMet As String = ""
        sDenomExplainBypass = ""
        Dim nDenominator As Integer
        ' The percentage is stored exactly as returned by each routine; this handler never divides
        ' numerator by denominator, so it does no zero-denominator handling of its own.
        Dim dPercentMet As Decimal

        ''Check if a Provider is selected
        If cmbProvider.Text = "" Then
            ' Only an empty Text blocks the run; any non-empty text passes this check, whether it
            ' was picked from the list or typed in.
            MessageBox.Show("You must select a provider to get Meaningful Use statistics.")
            ' Leaving here writes nothing, so figures from any earlier run stay visible in the
            ' grid.
            Exit Sub
        End If


        ' Exact text comparison: only the string "Stage 1" selects the first list. Any other
        ' value, including an empty selection, falls through to the Else branch and produces the
        ' Stage 2 rows.
        If cmbStage.Text = "Stage 1" Then
            ''Get Metrics For Each
            ''Also need to get each Denominator Explanation

            ''Measure 1 Problem List
            MEASURE_ProblemList4(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Every row in both branches uses the same column layout: 1 numerator, 2 denominator,
            ' 3 percent met, 7 denominator explanation, 8 numerator explanation; this handler
            ' never touches columns 4 to 6. For example, if the call leaves nNumerator at 45 and
            ' nDenominator at 50, cell (1,1) gets 45 and cell (1,2) gets 50. Column 3 gets
            ' whatever dPercentMet holds, because the percentage is not recomputed from those two
            ' counts here.
            fgMeaningfulUse(1, 1) = nNumerator
            fgMeaningfulUse(1, 2) = nDenominator
            fgMeaningfulUse(1, 3) = dPercentMet
            ' The arguments pass the numerator explanation before the denominator explanation, but
            ' the columns run the other way, 7 for denominator and 8 for numerator; keep that
            ' crossing when adding a measure.
            fgMeaningfulUse(1, 7) = sDenomExplainBypass
            fgMeaningfulUse(1, 8) = sNumExplainMet

            ''Measure 2 Medication List
            MEASURE_MedicationList5(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(2, 1) = nNumerator
            fgMeaningfulUse(2, 2) = nDenominator
            fgMeaningfulUse(2, 3) = dPercentMet
            fgMeaningfulUse(2, 7) = sDenomExplainBypass
            fgMeaningfulUse(2, 8) = sNumExplainMet

            ''Measure 3 Medication Allergy List
            MEASURE_MedicationAllergyList6(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(3, 1) = nNumerator
            fgMeaningfulUse(3, 2) = nDenominator
            fgMeaningfulUse(3, 3) = dPercentMet
            fgMeaningfulUse(3, 7) = sDenomExplainBypass
            fgMeaningfulUse(3, 8) = sNumExplainMet

            ''Measure 4 Use CPOE
            MEASURE_UseCPOEMeds7(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(4, 1) = nNumerator
            fgMeaningfulUse(4, 2) = nDenominator
            fgMeaningfulUse(4, 3) = dPercentMet
            fgMeaningfulUse(4, 7) = sDenomExplainBypass
            fgMeaningfulUse(4, 8) = sNumExplainMet

            ''Measure 13 Electronic Transmit Prescriptions
            MEASURE_TransmitPrescriptions8(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Grid rows follow call order, not the measure numbers in the comments. Measure 13 is
            ' the fifth call in this branch, so it lands in row 5, and measure 5 moves down to row
            ' 6.
            fgMeaningfulUse(5, 1) = nNumerator
            fgMeaningfulUse(5, 2) = nDenominator
            fgMeaningfulUse(5, 3) = dPercentMet
            fgMeaningfulUse(5, 7) = sDenomExplainBypass
            fgMeaningfulUse(5, 8) = sNumExplainMet

            ''Measure 5 Record Demographics
            MEASURE_RecordDemographics9(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(6, 1) = nNumerator
            fgMeaningfulUse(6, 2) = nDenominator
            fgMeaningfulUse(6, 3) = dPercentMet
            fgMeaningfulUse(6, 7) = sDenomExplainBypass
            fgMeaningfulUse(6, 8) = sNumExplainMet

            ''Measure 6A Track Vital Signs
            MEASURE_VitalSigns10A(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' The A, B and C vital-sign routines each fill their own row, so this one measure
            ' takes three consecutive rows, 7 to 9 here and 6 to 8 in the Stage 2 list.
            fgMeaningfulUse(7, 1) = nNumerator
            fgMeaningfulUse(7, 2) = nDenominator
            fgMeaningfulUse(7, 3) = dPercentMet
            fgMeaningfulUse(7, 7) = sDenomExplainBypass
            fgMeaningfulUse(7, 8) = sNumExplainMet

            ''Measure 6B Track Vital Signs
            MEASURE_VitalSigns10B(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(8, 1) = nNumerator
            fgMeaningfulUse(8, 2) = nDenominator
            fgMeaningfulUse(8, 3) = dPercentMet
            fgMeaningfulUse(8, 7) = sDenomExplainBypass
            fgMeaningfulUse(8, 8) = sNumExplainMet

            ''Measure 6C Track Vital Signs
            MEASURE_VitalSigns10C(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(9, 1) = nNumerator
            fgMeaningfulUse(9, 2) = nDenominator
            fgMeaningfulUse(9, 3) = dPercentMet
            fgMeaningfulUse(9, 7) = sDenomExplainBypass
            fgMeaningfulUse(9, 8) = sNumExplainMet

            ''Measure 7 Smoking Status
            MEASURE_SmokingStatus11(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(10, 1) = nNumerator
            fgMeaningfulUse(10, 2) = nDenominator
            fgMeaningfulUse(10, 3) = dPercentMet
            fgMeaningfulUse(10, 7) = sDenomExplainBypass
            fgMeaningfulUse(10, 8) = sNumExplainMet

            ''Measure 8 Lab Results12
            MEASURE_LabResults12(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(11, 1) = nNumerator
            fgMeaningfulUse(11, 2) = nDenominator
            fgMeaningfulUse(11, 3) = dPercentMet
            fgMeaningfulUse(11, 7) = sDenomExplainBypass
            fgMeaningfulUse(11, 8) = sNumExplainMet

            ''Measure 9 Patient Reminders13
            MEASURE_PatientReminders13(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(12, 1) = nNumerator
            fgMeaningfulUse(12, 2) = nDenominator
            fgMeaningfulUse(12, 3) = dPercentMet
            fgMeaningfulUse(12, 7) = sDenomExplainBypass
            fgMeaningfulUse(12, 8) = sNumExplainMet

            ''Measure 10A Timely Access14
            MEASURE_TimelyAccess14A(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Timely access is likewise split into A and B parts on consecutive rows, 13 and 14
            ' here and 12 and 13 in the Stage 2 list.
            fgMeaningfulUse(13, 1) = nNumerator
            fgMeaningfulUse(13, 2) = nDenominator
            fgMeaningfulUse(13, 3) = dPercentMet
            fgMeaningfulUse(13, 7) = sDenomExplainBypass
            fgMeaningfulUse(13, 8) = sNumExplainMet

            ''Measure 10B Timely Access14
            MEASURE_TimelyAccess14B(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(14, 1) = nNumerator
            fgMeaningfulUse(14, 2) = nDenominator
            fgMeaningfulUse(14, 3) = dPercentMet
            fgMeaningfulUse(14, 7) = sDenomExplainBypass
            fgMeaningfulUse(14, 8) = sNumExplainMet

            ''Measure 11 Clinical Summaries15
            MEASURE_ClinicalSummaries15(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(15, 1) = nNumerator
            fgMeaningfulUse(15, 2) = nDenominator
            fgMeaningfulUse(15, 3) = dPercentMet
            fgMeaningfulUse(15, 7) = sDenomExplainBypass
            fgMeaningfulUse(15, 8) = sNumExplainMet

            ''MEASURE 12 Patient Education16
            MEASURE_PatientEducation16(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(16, 1) = nNumerator
            fgMeaningfulUse(16, 2) = nDenominator
            fgMeaningfulUse(16, 3) = dPercentMet
            fgMeaningfulUse(16, 7) = sDenomExplainBypass
            fgMeaningfulUse(16, 8) = sNumExplainMet

            ''MEASURE 14 Transition of Care In
            MEASURE_TransitionIn17(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Transition of care in is row 17 in this list but row 16 in the Stage 2 list, because
            ' the two lists contain different measures before it.
            fgMeaningfulUse(17, 1) = nNumerator
            fgMeaningfulUse(17, 2) = nDenominator
            fgMeaningfulUse(17, 3) = dPercentMet
            fgMeaningfulUse(17, 7) = sDenomExplainBypass
            fgMeaningfulUse(17, 8) = sNumExplainMet

            ''Measure 15A Transition of Care Out
            MEASURE_TransitionOut18A(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Row 18 is the last row this branch writes. Rows 19 onward keep whatever they already
            ' held, for instance values from an earlier Stage 2 run on the same grid.
            fgMeaningfulUse(18, 1) = nNumerator
            fgMeaningfulUse(18, 2) = nDenominator
            fgMeaningfulUse(18, 3) = dPercentMet
            fgMeaningfulUse(18, 7) = sDenomExplainBypass
            fgMeaningfulUse(18, 8) = sNumExplainMet


        Else
            ''Stage 2
            ''Get Metrics For Each
            ''Also need to get each Denominator Explanation

            ''Measure 4A Use CPOE - Medication
            MEASURE_UseCPOEMeds7(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' The Stage 2 list starts with the same MEASURE_UseCPOEMeds7 call that fills row 4 in
            ' Stage 1. Shared routines are called with the same variables in both branches, so
            ' only the target row differs between the two lists.
            fgMeaningfulUse(1, 1) = nNumerator
            fgMeaningfulUse(1, 2) = nDenominator
            fgMeaningfulUse(1, 3) = dPercentMet
            fgMeaningfulUse(1, 7) = sDenomExplainBypass
            fgMeaningfulUse(1, 8) = sNumExplainMet

            ''Measure 4B Use CPOE - Radiology
            MEASURE_UseCPOERad7(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' The radiology and lab CPOE calls, in rows 2 and 3, appear only in this branch.
            fgMeaningfulUse(2, 1) = nNumerator
            fgMeaningfulUse(2, 2) = nDenominator
            fgMeaningfulUse(2, 3) = dPercentMet
            fgMeaningfulUse(2, 7) = sDenomExplainBypass
            fgMeaningfulUse(2, 8) = sNumExplainMet

            ''Measure 4C Use CPOE - Lab
            MEASURE_UseCPOELab7(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(3, 1) = nNumerator
            fgMeaningfulUse(3, 2) = nDenominator
            fgMeaningfulUse(3, 3) = dPercentMet
            fgMeaningfulUse(3, 7) = sDenomExplainBypass
            fgMeaningfulUse(3, 8) = sNumExplainMet

            ''Measure 5 Electronic Transmit Prescriptions
            MEASURE_TransmitPrescriptions8(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Each measure shared with Stage 1, from here through transition of care out 15A, sits
            ' one row above its Stage 1 row. For example, transmit prescriptions is row 4 here but
            ' row 5 in Stage 1, and smoking status is row 9 here but row 10 there.
            fgMeaningfulUse(4, 1) = nNumerator
            fgMeaningfulUse(4, 2) = nDenominator
            fgMeaningfulUse(4, 3) = dPercentMet
            fgMeaningfulUse(4, 7) = sDenomExplainBypass
            fgMeaningfulUse(4, 8) = sNumExplainMet

            ''Measure 6 Record Demographics
            MEASURE_RecordDemographics9(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(5, 1) = nNumerator
            fgMeaningfulUse(5, 2) = nDenominator
            fgMeaningfulUse(5, 3) = dPercentMet
            fgMeaningfulUse(5, 7) = sDenomExplainBypass
            fgMeaningfulUse(5, 8) = sNumExplainMet

            ''Measure 7A Track Vital Signs
            MEASURE_VitalSigns10A(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(6, 1) = nNumerator
            fgMeaningfulUse(6, 2) = nDenominator
            fgMeaningfulUse(6, 3) = dPercentMet
            fgMeaningfulUse(6, 7) = sDenomExplainBypass
            fgMeaningfulUse(6, 8) = sNumExplainMet

            ''Measure 7B Track Vital Signs
            MEASURE_VitalSigns10B(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(7, 1) = nNumerator
            fgMeaningfulUse(7, 2) = nDenominator
            fgMeaningfulUse(7, 3) = dPercentMet
            fgMeaningfulUse(7, 7) = sDenomExplainBypass
            fgMeaningfulUse(7, 8) = sNumExplainMet

            ''Measure 7C Track Vital Signs
            MEASURE_VitalSigns10C(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(8, 1) = nNumerator
            fgMeaningfulUse(8, 2) = nDenominator
            fgMeaningfulUse(8, 3) = dPercentMet
            fgMeaningfulUse(8, 7) = sDenomExplainBypass
            fgMeaningfulUse(8, 8) = sNumExplainMet

            ''Measure 8 Smoking Status
            MEASURE_SmokingStatus11(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(9, 1) = nNumerator
            fgMeaningfulUse(9, 2) = nDenominator
            fgMeaningfulUse(9, 3) = dPercentMet
            fgMeaningfulUse(9, 7) = sDenomExplainBypass
            fgMeaningfulUse(9, 8) = sNumExplainMet

            ''Measure 9 Lab Results12
            MEASURE_LabResults12(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(10, 1) = nNumerator
            fgMeaningfulUse(10, 2) = nDenominator
            fgMeaningfulUse(10, 3) = dPercentMet
            fgMeaningfulUse(10, 7) = sDenomExplainBypass
            fgMeaningfulUse(10, 8) = sNumExplainMet

            ''Measure 10 Patient Reminders13
            MEASURE_PatientReminders13(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(11, 1) = nNumerator
            fgMeaningfulUse(11, 2) = nDenominator
            fgMeaningfulUse(11, 3) = dPercentMet
            fgMeaningfulUse(11, 7) = sDenomExplainBypass
            fgMeaningfulUse(11, 8) = sNumExplainMet

            ''Measure 11A Timely Access14
            MEASURE_TimelyAccess14A(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(12, 1) = nNumerator
            fgMeaningfulUse(12, 2) = nDenominator
            fgMeaningfulUse(12, 3) = dPercentMet
            fgMeaningfulUse(12, 7) = sDenomExplainBypass
            fgMeaningfulUse(12, 8) = sNumExplainMet

            ''Measure 11B Timely Access14
            MEASURE_TimelyAccess14B(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(13, 1) = nNumerator
            fgMeaningfulUse(13, 2) = nDenominator
            fgMeaningfulUse(13, 3) = dPercentMet
            fgMeaningfulUse(13, 7) = sDenomExplainBypass
            fgMeaningfulUse(13, 8) = sNumExplainMet

            ''Measure 12 Clinical Summaries15
            MEASURE_ClinicalSummaries15(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(14, 1) = nNumerator
            fgMeaningfulUse(14, 2) = nDenominator
            fgMeaningfulUse(14, 3) = dPercentMet
            fgMeaningfulUse(14, 7) = sDenomExplainBypass
            fgMeaningfulUse(14, 8) = sNumExplainMet

            ''MEASURE 13 Patient Education16
            MEASURE_PatientEducation16(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(15, 1) = nNumerator
            fgMeaningfulUse(15, 2) = nDenominator
            fgMeaningfulUse(15, 3) = dPercentMet
            fgMeaningfulUse(15, 7) = sDenomExplainBypass
            fgMeaningfulUse(15, 8) = sNumExplainMet

            ''MEASURE 14 Transition of Care In
            MEASURE_TransitionIn17(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(16, 1) = nNumerator
            fgMeaningfulUse(16, 2) = nDenominator
            fgMeaningfulUse(16, 3) = dPercentMet
            fgMeaningfulUse(16, 7) = sDenomExplainBypass
            fgMeaningfulUse(16, 8) = sNumExplainMet

            ''Measure 15A Transition of Care Out
            MEASURE_TransitionOut18A(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(17, 1) = nNumerator
            fgMeaningfulUse(17, 2) = nDenominator
            fgMeaningfulUse(17, 3) = dPercentMet
            fgMeaningfulUse(17, 7) = sDenomExplainBypass
            fgMeaningfulUse(17, 8) = sNumExplainMet

            ''Measure 15B Transition of Care Out
            MEASURE_TransitionOut18B(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Transition of care out 15B appears only in this branch, in row 18, directly after
            ' 15A in row 17.
            fgMeaningfulUse(18, 1) = nNumerator
            fgMeaningfulUse(18, 2) = nDenominator
            fgMeaningfulUse(18, 3) = dPercentMet
            fgMeaningfulUse(18, 7) = sDenomExplainBypass
            fgMeaningfulUse(18, 8) = sNumExplainMet

            ''Measure 16 Secure Messaging 19
            MEASURE_SecureMessaging19(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Rows 19 to 22 are written only by this branch, so after a Stage 1 run they have not
            ' been refreshed by this handler.
            fgMeaningfulUse(19, 1) = nNumerator
            fgMeaningfulUse(19, 2) = nDenominator
            fgMeaningfulUse(19, 3) = dPercentMet
            fgMeaningfulUse(19, 7) = sDenomExplainBypass
            fgMeaningfulUse(19, 8) = sNumExplainMet

            ''Measre 17 Imaging20
            MEASURE_Imaging20(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(20, 1) = nNumerator
            fgMeaningfulUse(20, 2) = nDenominator
            fgMeaningfulUse(20, 3) = dPercentMet
            fgMeaningfulUse(20, 7) = sDenomExplainBypass
            fgMeaningfulUse(20, 8) = sNumExplainMet

            ''Measure 18 Family History21
            MEASURE_FamilyHistory21(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            fgMeaningfulUse(21, 1) = nNumerator
            fgMeaningfulUse(21, 2) = nDenominator
            fgMeaningfulUse(21, 3) = dPercentMet
            fgMeaningfulUse(21, 7) = sDenomExplainBypass
            fgMeaningfulUse(21, 8) = sNumExplainMet

            ''Measure 19 Electronic Notes22
            MEASURE_ElectronicNotes22(nNumerator, nDenominator, dPercentMet, sNumExplainMet, sDenomExplainBypass)
            ' Row 22 is the last row written, ending the Stage 2 list after 22 calls. Nothing
            ' after this step sorts, totals or formats the rows.
            fgMeaningfulUse(22, 1) = nNumerator
            fgMeaningfulUse(22, 2) = nDenominator
            fgMeaningfulUse(22, 3) = dPercentMet
            fgMeaningfulUse(22, 7) = sDenomExplainBypass
            fgMeaningfulUse(22, 8) = sNumExplainMet

        End If


    End Sub

End Class
