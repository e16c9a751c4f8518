' Backs the criteria side of a patient-list search form. It loads diagnosis categories and active
' diagnostic codes into an available-codes grid, and lets the user move codes between that grid
' and a query grid. Each refresh of the available grid drops codes already chosen, matched by
' description. On search it checks the age range and rebuilds the result list view's extra columns
' from the chosen codes, medication and lab tests, then hands the code ids and dates to
' PopulateListViewSearch. CategoryId must stay index-aligned with the category combo's items.
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.globals
Imports System.Data.SqlClient
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms.ListView
Imports patient.patientData
Imports Melralin.Solutions.swfrmStandard
Imports XAPI
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports C1.Win.C1Report


Partial Public Class GeneratePatientLists
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Declarations "

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Categories are loaded before the code grid is filled, because a default category selected
    ''' inside LoadCategories already drives which codes PopulateAvailableCodes returns.
    ''' </summary>
    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        fgAvailableCodes.Styles.EmptyArea.BackColor = Color.White
        Me.LoadCategories()
        Me.PopulateAvailableCodes()

        cmbCategories.SelectedValue = "-1"

        'Set the date picker defaults
        dtpFromDate.bInitializing = False
        dtpFromDate.bStayFalse = False
        dtpFromDate.Format = DateTimePickerFormat.Short
        dtpFromDate.bSkipValueChangedFormating = True

        dtpToDate.bInitializing = False
        dtpToDate.bStayFalse = False
        dtpToDate.Format = DateTimePickerFormat.Short
        dtpToDate.bSkipValueChangedFormating = True
        Return True
    End Function

    ''' <summary>
    ''' Checks the age range only when the search type is "Between"; other types always pass.
    ''' Comparing Text to Nothing is true for an empty string, so blank boxes are caught first. Then
    ''' both values must parse as integers ("4.5" fails), and an end below the start is rejected
    ''' (begin 40, end 30).
    ''' </summary>
    Private Function isValid() As Boolean
        If cmbAgeSearchType.Text = "Between" Then
            If txtAgeBegin.Text = Nothing Then
                MessageBox.Show("Please enter a beginning age for the age range.")
                Return False
            End If
            If txtAgeEnd.Text = Nothing Then
                MessageBox.Show("Please enter an ending age for the age range.")
                Return False
            End If
            Dim iAgeBegin As Integer
            Dim iAgeEnd As Integer
            If Not Integer.TryParse(txtAgeBegin.Text, iAgeBegin) OrElse Not Integer.TryParse(txtAgeEnd.Text, iAgeEnd) Then
                MessageBox.Show("Please enter whole numbers for the age range.")
                Return False
            End If
            If iAgeEnd < iAgeBegin Then
                MessageBox.Show("The ending age range can not be less than the beginning age range.")
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub PopulateAvailableCodes()
        Dim tr As Row
        Dim dr As SqlClient.SqlDataReader
        Dim lvItem As ListViewItem
        Dim i As Integer
        Dim sDesc As String
        Dim sSql As String


        ' Keeps row 0, the grid's first row, and removes every row below it; with only that row
        ' left the range is empty and nothing is removed.
        fgAvailableCodes.Rows.RemoveRange(1, fgAvailableCodes.Rows.Count - 1)

        If cmbCategories.Text <> "" Then
            sSql = "select diagnostic_id, code, code code_decimal,  description, category "
            sSql = sSql & " from diagnostic_codes a, categories_mapping b "
            sSql = sSql & " where a.status = 'Active' "
            ' The combo index is used directly as a CategoryId index, which only works while both
            ' lists are filled in the same order. The blank item added last has no CategoryId
            ' entry, but its Text is empty, so the else branch handles it.
            sSql = sSql & "and b.mapped_id = a.diagnostic_id and b.cat_type = 'Diagnosis' and b.category_id = " & Me.CategoryId.Item(cmbCategories.SelectedIndex).ToString
        Else
            sSql = "select diagnostic_id, code, code code_decimal,  description, category "
            sSql = sSql & " from diagnostic_codes a "
            sSql = sSql & " where a.status = 'Active' "
        End If

        ' Searching text
        If txtContains.Text <> "" Then
            ' Description filter is a substring match; the text goes through FixQuotesForSql
            ' before being concatenated into the statement.
            sSql = sSql & " and description like '%" & swglobals.FixQuotesForSql(txtContains.Text) & "%' "
        End If

        ' Searching ICD Code
        If txtIcdCode.Text <> "" Then
            ' Code filter is a prefix match, so "E11" keeps every code starting with E11.
            sSql = sSql & " and code like '" & swglobals.FixQuotesForSql(txtIcdCode.Text) & "%' "
        End If

        ' When gInPhaseEnabled is set, only codes with a non-empty external_diagnostic_id are
        ' listed.
        If gInPhaseEnabled = True Then
            sSql = sSql & " and external_diagnostic_id is not null and external_diagnostic_id != '' "
        End If

        ' With a category the category's sequence_no ordering applies; otherwise "order by 3"
        ' sorts on the third select column, code_decimal, which is the code itself.
        If cmbCategories.Text <> "" Then
            sSql &= " order by sequence_no"
        Else
            sSql &= " order by 3"
        End If

        ' Grid column 0 holds the id, 1 the code and 2 the description; hideDuplicates compares
        ' column 2 and btnRun_Click reads columns 0 and 2.
        dr = ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        Do While dr.Read
            tr = fgAvailableCodes.Rows.Add
            fgAvailableCodes.Item(tr.Index, 0) = CStr(dr.Item("diagnostic_id"))
            fgAvailableCodes.Item(tr.Index, 1) = sNullToEmpty(dr.Item("code"))
            fgAvailableCodes.Item(tr.Index, 2) = sNullToEmpty(dr.Item("description"))
        Loop

        dr.Close()
    End Sub

    ''' <summary>
    ''' Every filter change reloads the full list, so hideDuplicates must run afterwards or
    ''' already-chosen codes would show in both grids.
    ''' </summary>
    Private Sub cmbCategories_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCategories.SelectedIndexChanged
        Me.PopulateAvailableCodes()
        Me.hideDuplicates(fgQueryCodes, fgAvailableCodes)

    End Sub
    ''' <summary>
    ''' Runs on every key release, so each keystroke issues a fresh query.
    ''' </summary>
    Private Sub txtContains_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtContains.KeyUp
        Me.PopulateAvailableCodes()
        Me.hideDuplicates(fgQueryCodes, fgAvailableCodes)
    End Sub
    Private Sub txtIcdCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIcdCode.KeyUp
        Me.PopulateAvailableCodes()
        Me.hideDuplicates(fgQueryCodes, fgAvailableCodes)
    End Sub
    ''' <summary>
    ''' Fills CategoryId and the combo in step, row by row, and tracks the row position in i so a
    ''' matching default category can be preselected. The default applies only when
    ''' gDefaultDiagnosisCategoryId is positive and equals a loaded id.
    ''' </summary>
    Private Sub LoadCategories()
        Dim iDefault As Integer = -1
        Dim i As Integer
        Dim sSql As String
        Dim dr As SqlClient.SqlDataReader

        sSql = "select category_id, description from categories where cat_type = 'Diagnosis' order by sequence_no"

        dr = ExecuteReader(gDBConnection1, CommandType.Text, sSql)

        Do While dr.Read
            Me.CategoryId.Add(dr.Item(0))
            cmbCategories.Items.Add(sNullToEmpty(dr.Item(1)))
            If gDefaultDiagnosisCategoryId > 0 Then
                If gDefaultDiagnosisCategoryId = intNullToEmpty(dr.Item(0)) Then
                    iDefault = i
                End If
            End If
            i += 1
        Loop
        dr.Close()
        ' The blank item is appended after all categories, so it never shifts the indexes shared
        ' with CategoryId.
        cmbCategories.Items.Add("")  'Added to make the selection default to blank
        If iDefault >= 0 Then
            cmbCategories.SelectedIndex = iDefault
        End If
    End Sub

    ''' <summary>
    ''' Performs the same reload-then-dedupe refresh as the other filter handlers.
    ''' </summary>
    Private Sub cmbCase_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.PopulateAvailableCodes()
        Me.hideDuplicates(fgQueryCodes, fgAvailableCodes)

    End Sub

    ''' <summary>
    ''' Only edits in column 4 get the DiagCount drop-down list.
    ''' </summary>
    Private Sub fgAvailableCodes_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        If e.Col = 4 Then
            fgAvailableCodes.ComboList = DiagCount
        End If
    End Sub

    ''' <summary>
    ''' Copies every column of the chosen source row into a new row at the end of the target grid,
    ''' then deletes the source row. The copy uses the source grid's column count, so both grids
    ''' need the same column layout.
    ''' </summary>
    Public Sub moveGridSelection(ByRef fromGrid As C1FlexGrid, ByRef toGrid As C1FlexGrid, ByVal selRow As Integer)
        Dim col As Short
        Dim irow As Object
        Dim tr As Row


        irow = selRow
        tr = toGrid.Rows.Add
        For col = 0 To fromGrid.Cols.Count - 1

            tr.Item(col) = fromGrid(irow, col)
        Next
        fromGrid.Rows.Remove(irow)

    End Sub
    ''' <summary>
    ''' Compares descriptions in column 2. After any removal the row indexes of removeGrid shift, so
    ''' instead of continuing the loops it restarts the whole scan through recursion and exits.
    ''' Example: two chosen codes both present in removeGrid cost two removals and three full scans,
    ''' the last finding nothing.
    ''' </summary>
    Public Sub hideDuplicates(ByRef checkGrid As C1FlexGrid, ByRef removeGrid As C1FlexGrid)
        Dim i As Integer
        Dim j As Integer
        Dim desc As String


        For i = 1 To checkGrid.Rows.Count - 1
            desc = checkGrid(i, 2)
            For j = 1 To removeGrid.Rows.Count - 1
                If desc = removeGrid(j, 2) Then

                    removeGrid.Rows.Remove(j)

                    hideDuplicates(checkGrid, removeGrid)
                    Exit Sub

                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Runs only after isValid passes; dates are passed on as short-date strings.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbSearch.Click
        If Me.isValid Then
            Dim sFromDate As String = Me.dtpFromDate.Value.ToShortDateString
            Dim sToDate As String = Me.dtpToDate.Value.ToShortDateString
            Dim alID As New ArrayList()

            ' Takes column 0 (the diagnostic id) of every query-grid row, including row 0, which
            ' is then dropped.
            For Each tr As Row In fgQueryCodes.Rows
                alID.Add(CStr(tr(0)))
            Next

            'First row has no value
            alID.RemoveAt(0)


            ' Clearing items and removing columns beyond the fixed ones keeps repeated searches
            ' from stacking extra columns.
            lvPatientList.Items.Clear()
            DeleteExtraColumns()

            'Add first column
            Dim cAddress As New System.Windows.Forms.ColumnHeader
            Dim cPhone As New System.Windows.Forms.ColumnHeader

            'Add columns to it for viewing details
            cAddress.Text = "Address"
            cAddress.Width = 212
            cAddress.TextAlign = HorizontalAlignment.Left

            cPhone.Text = "Phone Number"
            cPhone.Width = 190
            cPhone.TextAlign = HorizontalAlignment.Left

            lvPatientList.Columns.Add(cAddress)
            lvPatientList.Columns.Add(cPhone)

            'Add Diagnosis Columns (when Condition is selected)
            If fgQueryCodes.Rows.Count - 1 > 0 Then
                ' Adds one column per chosen code, headed by its description and skipping row 0.
                For Each tr As Row In fgQueryCodes.Rows
                    If tr.Index > 0 Then
                        Dim cDiagSearchColumn As New System.Windows.Forms.ColumnHeader
                        cDiagSearchColumn.Text = fgQueryCodes.Item(tr.Index, 2)
                        cDiagSearchColumn.Width = 180
                        cDiagSearchColumn.TextAlign = HorizontalAlignment.Left
                        lvPatientList.Columns.Add(cDiagSearchColumn)
                        bDiagnosisColumn = True
                    End If
                Next
            End If

            'Add Medication Column
            If cmbMedications.Text <> "" And (rbHas.Checked = True Or rbHasNot.Checked = True) Then
                ' Medication and strength columns are added only when a medication is named and
                ' either the "has" or the "has not" option is checked.
                Dim cSearchMedColumn As New System.Windows.Forms.ColumnHeader
                Dim cSearchStrengthColumn As New System.Windows.Forms.ColumnHeader

                cSearchMedColumn.Text = "Medication"
                cSearchMedColumn.Width = 180
                cSearchMedColumn.TextAlign = HorizontalAlignment.Left
                lvPatientList.Columns.Add(cSearchMedColumn)

                cSearchStrengthColumn.Text = "Strength"
                cSearchStrengthColumn.Width = 90
                cSearchStrengthColumn.TextAlign = HorizontalAlignment.Left
                lvPatientList.Columns.Add(cSearchStrengthColumn)

                bMedColumn = True
            End If

            'Add Lab Result Column
            If lvLabResultSearch.Items.Count > 0 Then
                ' Each lab test in the criteria list adds two columns, one with its name and one
                ' with its name plus " Result".
                Dim cSearchTestColumn As System.Windows.Forms.ColumnHeader
                Dim cSearchResultColumn As System.Windows.Forms.ColumnHeader

                For Each item As Windows.Forms.ListViewItem In lvLabResultSearch.Items
                    cSearchTestColumn = New System.Windows.Forms.ColumnHeader
                    cSearchResultColumn = New System.Windows.Forms.ColumnHeader

                    cSearchTestColumn.Text = item.SubItems(0).Text
                    cSearchTestColumn.Width = 180
                    cSearchTestColumn.TextAlign = HorizontalAlignment.Left

                    cSearchResultColumn.Text = item.SubItems(0).Text & " Result"
                    cSearchResultColumn.Width = 180

                    lvPatientList.Columns.Add(cSearchTestColumn)
                    lvPatientList.Columns.Add(cSearchResultColumn)

                    bLabColumn = True
                Next
            End If

            ' Switches to the first tab before the list is filled.
            tbGeneratePatientList.SelectedIndex = 0


            'Populate the list view with the correct data
            Me.PopulateListViewSearch(alID, sFromDate, sToDate)

            'Refresh the listview
            lvPatientList.Refresh()

            'Clean up
            alID.Clear()

        End If
    End Sub

    ''' <summary>
    ''' RowSel above 0 excludes row 0 and the no-selection value.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If fgAvailableCodes.RowSel > 0 Then
            Me.moveGridSelection(fgAvailableCodes, fgQueryCodes, fgAvailableCodes.RowSel)
        Else
            MessageBox.Show("Please select a condition to add.")
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        If fgQueryCodes.RowSel > 0 Then
            Me.moveGridSelection(fgQueryCodes, fgAvailableCodes, fgQueryCodes.RowSel)
        Else
            MessageBox.Show("Please select a condition to remove.")
        End If
    End Sub

#End Region

#Region " Methods & Functions "

    ''' <summary>
    ''' Iterates over an array snapshot so removing columns doesn't disturb the enumeration. Only
    ''' columns 0 to 6 are kept, and the three column flags are reset only when at least one column
    ''' was removed.
    ''' </summary>
    Private Sub DeleteExtraColumns()
        For Each col As ColumnHeader In lvPatientList.Columns.Cast(Of ColumnHeader)().ToArray()
            If col.Index > 6 Then
                lvPatientList.Columns.Remove(col)
                bMedColumn = False
                bLabColumn = False
                bDiagnosisColumn = False
            End If
        Next
    End Sub

#End Region

End Class
