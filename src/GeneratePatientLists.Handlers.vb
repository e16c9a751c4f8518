' Backs a patient search form: it toggles and clears the search controls, builds lab-result
' criteria rows, and sends the patient result list to a phone-list report. GetEthnicity and
' GetMedStrength each run one text query on swglobals.gDBConnection2 and read the reader to the
' end. ResetFields is the shared way back to a blank search, and it finishes by calling
' PopulateAvailableCodes once the codes grid has been emptied.
Imports C1.Win.C1FlexGrid
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.globals

Partial Public Class GeneratePatientLists
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Joins ethnicity to patient on ethnicity_id to get a description for one patient. The result
    ''' is the value from the last row read. When no row matches, the result is Nothing rather than
    ''' an empty string.
    ''' </summary>
    Private Function GetEthnicity(ByVal id As String) As String
        Dim sSQL As String
        Dim drEthnicity As SqlClient.SqlDataReader
        Dim strEthnicity As String

        ' Doubling single quotes keeps the id inside its quoted literal, so O'Brien is embedded as
        ' O''Brien.
        sSQL = "select e.description from ethnicity e, patient p where e.ethnicity_id=p.ethnicity_id and p.patient_id='" & Replace(id, "'", "''") & "'"
        drEthnicity = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sSQL)
        While drEthnicity.Read()
            strEthnicity = swglobals.sNullToEmpty(drEthnicity("description"))
        End While
        drEthnicity.Close()
        Return strEthnicity
    End Function

    ''' <summary>
    ''' Builds "value unit" from the patient's matching medication row, so strength 500 with unit mg
    ''' gives "500 mg". If several rows match, the last one read wins. If none match, the result is
    ''' Nothing.
    ''' </summary>
    Private Function GetMedStrength(ByVal id As String, ByVal medication As String) As String
        Dim sSQL As String
        Dim drStrength As SqlClient.SqlDataReader
        Dim strength As String

        sSQL = "select pm.strength_value, pm.strength_unit from patient_medications pm where pm.patient_id='" & Replace(id, "'", "''") & "' and pm.medication='" & Replace(medication, "'", "''") & "'"
        drStrength = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sSQL)

        While drStrength.Read()
            strength = swglobals.sNullToEmpty(drStrength("strength_value")) & " " & swglobals.sNullToEmpty(drStrength("strength_unit"))
        End While
        drStrength.Close()
        Return strength
    End Function

    Private Sub cmbAgeSearchType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgeSearchType.SelectedIndexChanged
        ' Only "Between" needs an upper bound, so the second box and its label show only for that
        ' choice.
        If Me.cmbAgeSearchType.Text = "Between" Then
            Me.lblAnd.Visible = True
            Me.txtAgeEnd.Visible = True
        Else
            Me.lblAnd.Visible = False
            Me.txtAgeEnd.Visible = False
        End If
        ' Both age boxes are emptied on every change of type, so a number typed for the old type
        ' is not carried into the new one.
        Me.txtAgeBegin.Clear()
        Me.txtAgeEnd.Clear()
    End Sub

    Private Sub ddFromDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFromDate.ValueChanged
        ' Raising the To picker's minimum whenever From changes stops the range from ending before
        ' it starts.
        Me.dtpToDate.MinDate = Me.dtpFromDate.Value
    End Sub

    Private Sub pbAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbAdd.Click
        ' A criterion row is added only when test, operator and value are all filled in. Its
        ' columns are test name, operator and value, in that order.
        If Me.cmbTestName.Text <> "" And Me.cmbLogicalValueExpression.Text <> "" And Me.txtResultValue.Text <> "" Then
            Dim newItem As New ListViewItem(Me.cmbTestName.Text)
            newItem.SubItems.Add(Me.cmbLogicalValueExpression.Text)
            newItem.SubItems.Add(Me.txtResultValue.Text)
            Me.lvLabResultSearch.AddRow(newItem)
            Me.txtResultValue.Clear()
            Me.cmbTestName.SelectedValue = -1
            Me.cmbLogicalValueExpression.SelectedIndex = -1
        End If
    End Sub

    Private Sub pbRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbRemove.Click
        If Me.lvLabResultSearch.Items.Count > 0 Then
            If Me.lvLabResultSearch.SelectedItems.Count > 0 Then
                ' Only the first selected row is removed, even when several are selected.
                Me.lvLabResultSearch.Items(Me.lvLabResultSearch.SelectedIndices(0)).Remove()
            End If
        End If
    End Sub

    Private Sub cbIncludeDate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbIncludeDate.CheckedChanged
        If Me.cbIncludeDate.Checked Then
            Me.lblFrom.Enabled = True
            Me.lblTo.Enabled = True
            Me.dtpFromDate.Enabled = True
            Me.dtpToDate.Enabled = True
        Else
            Me.lblFrom.Enabled = False
            Me.lblTo.Enabled = False
            Me.dtpFromDate.Enabled = False
            Me.dtpToDate.Enabled = False
        End If
    End Sub

    Private Sub pbClearSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbClearSearch.Click
        ResetFields()
    End Sub

    Private Sub ResetFields()
        Me.cmbMedications.SelectedValue = -1
        Me.cmbTestName.SelectedValue = -1
        Me.cmbRace.Text = ""
        Me.cmbAgeSearchType.Text = ""
        Me.cmbLanguage.SelectedValue = -1
        Me.cmbEthnicity.SelectedValue = -1
        Me.cmbCategories.SelectedValue = -1
        Me.cmbLogicalValueExpression.SelectedIndex = -1

        Me.lvPatientList.Items.Clear()
        Me.lvLabResultSearch.Items.Clear()
        ' Row 0 is kept and every row after it is removed, so a grid with 5 rows loses rows 1
        ' through 4.
        Me.fgQueryCodes.Rows.RemoveRange(1, Me.fgQueryCodes.Rows.Count - 1)

        Me.txtResultValue.Clear()
        Me.rbMale.Checked = False
        Me.rbFemale.Checked = False
        Me.rbAll.Checked = False
        Me.rbHas.Checked = False
        Me.rbHasNot.Checked = False

        ' Restores And as the default choice, while both gender and both has or has-not choices
        ' end up unchecked.
        Me.rbOr.Checked = False
        Me.rbAnd.Checked = True

        Me.txtAgeBegin.Clear()
        Me.txtAgeEnd.Clear()
        Me.txtContains.Clear()
        Me.txtIcdCode.Clear()
        Me.PopulateAvailableCodes()
    End Sub

    Private Sub pbPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPrint.Click
        If Me.lvPatientList.Items.Count > 0 Then
            ' The dates stay Nothing when the date range is not included, and both go to the
            ' report that way.
            Dim FromDate As String = Nothing
            Dim ToDate As String = Nothing
            If Me.cbIncludeDate.Checked Then
                FromDate = Me.dtpFromDate.Value.ToShortDateString
                ToDate = Me.dtpToDate.Value.ToShortDateString
            End If

            Dim ptArray As New ArrayList
            ptArray.Clear()
            For Each itm As ListViewItem In Me.lvPatientList.Items
                ' Copies sub-items 0 to 4, 7 and 8, skipping 5 and 6, so each result row must have
                ' at least nine sub-items.
                ptArray.Add((New String() {itm.SubItems(0).Text, itm.SubItems(1).Text, itm.SubItems(2).Text, itm.SubItems(3).Text, itm.SubItems(4).Text, itm.SubItems(7).Text, itm.SubItems(8).Text}))
            Next

            Dim frmPrint As New SchedulerShared.ReportViewer(SchedulerShared.ReportViewer.ReportType.PatientPhoneListReport, _
                0, 0, 1, FromDate, ToDate, 0, Nothing, Nothing, 0, 0, _
                0, 0, 0, 0, ptArray, Nothing)
            swglobals.CenterMdiWindow(frmPrint)
            frmPrint.Show()
        Else
            ' An empty result list opens no report and only shows this message.
            MessageBox.Show("Search result field has no entries!")
        End If
    End Sub

End Class
