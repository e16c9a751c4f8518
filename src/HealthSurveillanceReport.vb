' A form for choosing active diagnosis codes and a date range, and then opening a surveillance
' report on them. The category combo and the two text filters each rebuild the list of available
' codes from the database. Codes already chosen are then dropped from that list by matching their
' descriptions. Add and Remove move whole rows between the available grid and the query grid. Run
' collects the ids and descriptions of the chosen rows, skipping the header row, and passes them
' with both dates to a SurveillanceReportGen window. It then relays that window's updateReports
' event as this form's own.
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swfrmStandard.swfrmStandard
Imports Melralin.Solutions.swdbhelper

Public Class HealthSurveillanceReport
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Holds the category_id values in the same order as the items of cmbCategories, so a combo
    ''' index maps straight to an id; the blank item added last has no entry here.
    ''' </summary>
    Private CategoryId As New ArrayList
    Private PlanAudit As New ArrayList
    ''' <summary>
    ''' Pipe-separated choices 1 to 10, handed to the available grid as the drop-down list for
    ''' column 4.
    ''' </summary>
    Private DiagCount As String = "1|2|3|4|5|6|7|8|9|10|"

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Structure StructAudits
        Dim OriginalValue As String
        Dim CurrentValue As String
        Dim Column As String
    End Structure

#End Region

#Region " LoadComplete()"

    ''' <summary>
    ''' Categories must load before the codes, because PopulateAvailableCodes reads
    ''' cmbCategories.Text and indexes CategoryId with the combo's selected index.
    ''' </summary>
    Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        fgAvailableCodes.Styles.EmptyArea.BackColor = Color.White

        LoadCategories()
        PopulateAvailableCodes()

        cmbCategories.SelectedValue = "-1"

        dtpFromDate.bInitializing = False
        dtpFromDate.bStayFalse = False
        dtpFromDate.Format = DateTimePickerFormat.Short
        dtpFromDate.bSkipValueChangedFormating = True

        dtpToDate.bInitializing = False
        dtpToDate.bStayFalse = False
        dtpToDate.Format = DateTimePickerFormat.Short
        dtpToDate.bSkipValueChangedFormating = True

    End Function

#End Region

#Region " PopulateAvailableCodes()"

    ''' <summary>
    ''' Clears every row except header row 0, then builds the query. With a category chosen it joins
    ''' categories_mapping and sorts by sequence_no; without one it lists all active codes. The text
    ''' filters add AND clauses to the WHERE clause: "contains" matches anywhere in the description,
    ''' while the code box matches a prefix, so typing 25 keeps only codes starting with 25.
    ''' </summary>
    Private Sub PopulateAvailableCodes()
        fgAvailableCodes.Rows.RemoveRange(1, fgAvailableCodes.Rows.Count - 1)

        Dim sSql As String
        Dim dr As SqlClient.SqlDataReader

        If Not cmbCategories.Text = "" Then
            sSql = "select diagnostic_id, code, code code_decimal,  description, category "
            sSql = sSql & " from diagnostic_codes a, categories_mapping b "
            sSql = sSql & " where a.status = 'Active' "
            ' This is reached only when Text is not blank, so the trailing blank combo item, which
            ' has no CategoryId entry, is never used as an index here.
            sSql = sSql & "and b.mapped_id = a.diagnostic_id and b.cat_type = 'Diagnosis' and b.category_id = " & CategoryId(cmbCategories.SelectedIndex).ToString
        Else
            sSql = "select diagnostic_id, code, code code_decimal,  description, category "
            sSql = sSql & " from diagnostic_codes a "
            sSql = sSql & " where a.status = 'Active' "
        End If

        If Not txtContains.Text = "" Then
            sSql = sSql & " and description like '%" & FixQuotesForSql(txtContains.Text) & "%' "
        End If

        If Not txtIcdCode.Text = "" Then
            sSql = sSql & " and code like '" & FixQuotesForSql(txtIcdCode.Text) & "%' "
        End If

        ' With gInPhaseEnabled set, only codes that have a non-empty external_diagnostic_id are
        ' listed.
        If gInPhaseEnabled Then
            sSql = sSql & " and external_diagnostic_id is not null and external_diagnostic_id != '' "
        End If

        If Not cmbCategories.Text = "" Then
            sSql = sSql & " order by sequence_no"
        Else
            ' Column 3 of the select list is code_decimal, which is the code column under another
            ' name, so uncategorised results sort by code.
            sSql = sSql & " order by 3"
        End If

        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)

        Dim rwNew As C1.Win.C1FlexGrid.Row
        ' Only the id, the code and the description go into grid columns 0 to 2; the category
        ' column that is also selected is not shown.
        While dr.Read()
            rwNew = fgAvailableCodes.Rows.Add()
            fgAvailableCodes.Item(rwNew.Index, 0) = CStr(dr("diagnostic_id"))
            fgAvailableCodes.Item(rwNew.Index, 1) = sNullToEmpty(dr("code"))
            fgAvailableCodes.Item(rwNew.Index, 2) = sNullToEmpty(dr("description"))
        End While

        dr.Close()

    End Sub

#End Region

#Region " RefreshAll()"

    ''' <summary>
    ''' Every filter change reruns the query and then strips out codes already in the query grid;
    ''' without the second call, chosen codes would show up in both grids.
    ''' </summary>
    Private Sub cmbCategories_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCategories.SelectedIndexChanged
        Call PopulateAvailableCodes()
        hideDuplicates(fgQueryCodes, fgAvailableCodes)
    End Sub

    Private Sub txtContains_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtContains.KeyUp
        Call PopulateAvailableCodes()
        hideDuplicates(fgQueryCodes, fgAvailableCodes)
    End Sub

    Private Sub txtIcdCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIcdCode.KeyUp
        Call PopulateAvailableCodes()
        hideDuplicates(fgQueryCodes, fgAvailableCodes)
    End Sub

#End Region

#Region " LoadCategories()"

    ''' <summary>
    ''' Counts the rows in i to find the position of gDefaultDiagnosisCategoryId. If the default is
    ''' not positive or matches no row, selectedIndex stays -1 and nothing is selected. The blank
    ''' item is added after the loop, so its index equals CategoryId.Count and has no id behind it.
    ''' </summary>
    Private Sub LoadCategories()
        Dim dr As SqlClient.SqlDataReader
        Dim sSql As String
        Dim i As Integer
        Dim selectedIndex As Integer = -1

        sSql = "select category_id, description from categories where cat_type = 'Diagnosis' order by sequence_no"
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        While dr.Read
            CategoryId.Add(dr(0))
            cmbCategories.Items.Add(sNullToEmpty(dr(1)))
            If gDefaultDiagnosisCategoryId > 0 Then
                If gDefaultDiagnosisCategoryId = intNullToEmpty(dr(0)) Then
                    selectedIndex = i
                End If
            End If
            i = i + 1
        End While
        dr.Close()
        cmbCategories.Items.Add("")
        cmbCategories.SelectedIndex = selectedIndex
    End Sub

#End Region

#Region " GetExternalDiagnosticId(ByVal DiagnosticId As String)"

    ''' <summary>
    ''' Returns the external_diagnostic_id of the first row read as text, or "0" when that value is
    ''' null.
    ''' </summary>
    Private Function GetExternalDiagnosticId(ByVal DiagnosticId As String) As String
        Dim sSql As String
        sSql = "select external_diagnostic_id from diagnostic_codes where diagnostic_id = " & DiagnosticId
        Dim dr As SqlClient.SqlDataReader
        Dim extDiagId As String
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        dr.Read()
        If Not dr.IsDBNull(0) Then
            extDiagId = dr.Item(0).ToString
        Else
            extDiagId = "0"
        End If
        dr.Close()
        Return extDiagId
    End Function

#End Region

    Private Sub cmbCase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call PopulateAvailableCodes()
        hideDuplicates(fgQueryCodes, fgAvailableCodes)
    End Sub

    Private _CaseId As New ArrayList
    Private _CaseProviderId As New ArrayList
    Private _VisitDateTable As New ArrayList
    Private _VisitIdTable As New ArrayList

#Region " fgAvailableCodes_BeforeEdit()"

    ''' <summary>
    ''' When column 4 is edited, the grid offers the numbers 1 to 10 from DiagCount as its combo
    ''' list.
    ''' </summary>
    Private Sub fgAvailableCodes_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        If e.Col = 4 Then fgAvailableCodes.ComboList = DiagCount
    End Sub

#End Region

#Region " Grid control functions"

    ''' <summary>
    ''' Appends a new row to toGrid and copies every column of the source row into it by position,
    ''' then removes the source row. The copy must come first, because removing the row first would
    ''' shift the following rows up under that index.
    ''' </summary>
    Public Sub moveGridSelection(ByRef fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef toGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal selRow As Integer)
        Dim col As Short
        Dim rw As C1.Win.C1FlexGrid.Row
        Dim index As Object

        index = selRow ' use index as variable for delete so fromGrid.Row updates

        ' copy row element by element
        rw = toGrid.Rows.Add()
        For col = 0 To fromGrid.Cols.Count - 1
            rw.Item(col) = fromGrid.Item(CInt(index), col)
        Next
        fromGrid.Rows.Remove(index)

    End Sub

    ''' <summary>
    ''' Compares the column 2 descriptions. On the first match it removes that row from removeGrid
    ''' and restarts the whole scan, since the removal shifts later rows and shrinks the row count
    ''' the loops are using. It returns once a full pass finds no match. For example, if "Asthma" is
    ''' in checkGrid and in row 5 of removeGrid, row 5 goes and the rescan finds nothing more.
    ''' </summary>
    Public Sub hideDuplicates(ByRef checkGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef removeGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim rw1, rw2 As Integer
        Dim matchString As String

        For rw1 = 1 To checkGrid.Rows.Count - 1
            matchString = checkGrid.Item(rw1, 2)
            For rw2 = 1 To removeGrid.Rows.Count - 1
                If matchString = removeGrid.Item(rw2, 2) Then
                    removeGrid.Rows.Remove(rw2)
                    hideDuplicates(checkGrid, removeGrid)
                    Exit Sub
                End If
            Next
        Next
    End Sub

#End Region

#Region " Run Button"
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbRun.Click
        ' Two rows means the header plus at least one chosen code.
        If fgQueryCodes.Rows.Count >= 2 Then
            ' The dates go to the report as short-date strings in the current culture's format.
            Dim fromDate As String = dtpFromDate.Value.ToShortDateString
            Dim toDate As String = dtpToDate.Value.ToShortDateString
            Dim idArray As New ArrayList
            Dim descArray As New ArrayList
            Dim rw As C1.Win.C1FlexGrid.Row
            For Each rw In fgQueryCodes.Rows
                idArray.Add(CStr(rw(0)))
            Next
            For Each rw In fgQueryCodes.Rows
                descArray.Add(CStr(rw(1)))
            Next
            ' Both loops also collect header row 0, which is dropped here so that only the code
            ' rows are passed on.
            idArray.RemoveAt(0)
            descArray.RemoveAt(0)
            Dim SRG As New SurveillanceReportGen(idArray, descArray, fromDate, toDate)
            CenterMdiWindow(SRG)
            SRG.Show()
            ' Forwards the report window's updateReports event through this form's own event.
            AddHandler SRG.updateReports, AddressOf updateReportsHandler
        Else
            MessageBox.Show("No Diagnosis selected.")
        End If
    End Sub
#End Region

#Region " Add/Remove Button"

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' RowSel is 0 when the header row is selected and negative when there is no selection, so
        ' both cases are refused.
        If fgAvailableCodes.RowSel <= 0 Then
            MessageBox.Show("Please select a medication to add.")
        Else
            Call moveGridSelection(fgAvailableCodes, fgQueryCodes, fgAvailableCodes.RowSel)
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If fgQueryCodes.RowSel <= 0 Then
            MessageBox.Show("Please select a medication to remove.")
        Else
            Call moveGridSelection(fgQueryCodes, fgAvailableCodes, fgQueryCodes.RowSel)
        End If
    End Sub

#End Region

#Region " updateCM stuff"

    Public Event updateReports()

    Private Sub updateReportsHandler()
        RaiseEvent updateReports()
    End Sub

#End Region

#Region " from- and to-date manipulations"

    Private Sub dtpFromDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFromDate.ValueChanged
        ' check if from date is later than to date, if yes add one day to from date and write into to date
        If CDate(dtpFromDate.Value) > CDate(dtpToDate.Value) Then
            dtpToDate.Value = CDate(dtpFromDate.Value).AddDays(1)
        End If
    End Sub

    Private Sub dtpToDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpToDate.ValueChanged
        ' check if to date is earlier than from date, if yes subtract one day from to date and write into from date
        If CDate(dtpFromDate.Value) > CDate(dtpToDate.Value) Then
            dtpFromDate.Value = CDate(dtpToDate.Value).AddDays(-1)
        End If
    End Sub

#End Region

End Class
