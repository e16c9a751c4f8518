' Lists patient orders in a grid, filtered by test date range, order type, provider, office and
' status, and prints that grid through a preview dialog. The constructor fills the three combo
' boxes and clears their text so that no filter from them applies, then calls Populate. The Search
' button calls Populate again after the user changes the filters. Populate reads order headers on
' one connection and, for each header, reads its detail lines on a second connection, joining them
' into one multi-line cell.
Imports melralin.solutions.globals
Imports melralin.solutions.swdbhelper
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports C1.Win.C1Preview
Imports C1.C1Report
Imports System.IO

Public Class GenerateOrdersList
    Inherits Melralin.solutions.swfrmstandard.swfrmStandard

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.cmbOffice.LoadComboBox()
        ' Populate only filters on a combo box whose Text is not empty, so clearing the text here
        ' means all offices, providers and statuses are shown at first.
        Me.cmbOffice.Text = ""

        Me.cmbProvider.LoadComboBox()
        Me.cmbProvider.Text = ""

        Me.cmbStatus.LoadComboBox()
        Me.cmbStatus.Text = ""

        Populate()

    End Sub

    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        Me.dtpFromDate.OriginalFormat = DateTimePickerFormat.Short
        Me.dtpToDate.OriginalFormat = DateTimePickerFormat.Short
        Me.rbSortName.Checked = True
        Return True
    End Function

    Public Sub Populate()

        ' Keeps row 0 (the header row) and removes every data row, so a repeated search replaces
        ' the list rather than adding to it.
        Me.fgOrders.Rows.RemoveRange(1, Me.fgOrders.Rows.Count - 1)

        Dim sSQL As String
        sSQL = "select a.patient_order_id, a.order_type, a.test_dt, a.status, a.patient_id, b.first_name, b.last_name "
        sSQL &= " from patient_orders a, patient b "
        sSQL &= " where a.patient_id = b.patient_id "
        ' ToString("u") gives "yyyy-MM-dd HH:mm:ssZ", and the first 10 characters keep only the
        ' date, e.g. '2024-03-05'. Orders with no test date are always included.
        sSQL &= " and ( (a.test_dt is null) OR (a.test_dt between '" + Me.dtpFromDate.Value.ToString("u").Substring(0, 10) + "' and '" + Me.dtpToDate.Value.ToString("u").Substring(0, 10) + "') ) "

        ' Each checked type button adds one condition. With none of these four checked, orders of
        ' every type are listed.
        If Me.rbXRAY.Checked Then
            sSQL &= " and a.order_type = 'XRay' "

        End If

        If Me.rbMRI.Checked Then
            sSQL &= " and a.order_type = 'MRI' "

        End If

        If Me.rbLab.Checked Then
            sSQL &= " and a.order_type = 'Lab' "
        End If

        If Me.rbProcedure.Checked Then
            sSQL &= " and a.order_type = 'Procedure' "
        End If

        If Me.cmbProvider.Text <> "" Then
            Dim sProvider As String = Me.cmbProvider.SelectedValue
            ' CLng turns the selected value into a number, so only a numeric id goes into the SQL.
            ' A value that is not numeric raises an error here.
            sSQL &= " and a.provider_id = " + CLng(sProvider).ToString
        End If

        If Me.cmbOffice.Text <> "" Then
            Dim sOffice As String = Me.cmbOffice.SelectedValue
            sSQL &= " and a.office_id = " + CLng(sOffice).ToString
        End If

        If Me.cmbStatus.Text <> "" Then
            Dim sStatus As String = Me.cmbStatus.Text
            ' Single quotes are doubled. Choosing "Pending" builds (a.status = 'Pending' OR
            ' a.status is null OR a.status = 'Active'), so orders with no status or an Active
            ' status also count as pending.
            sSQL &= " and  (a.status = '" + Replace(sStatus, "'", "''") + "' "
            If sStatus = "Pending" Then
                sSQL &= " OR a.status is null OR a.status = 'Active' "
            End If
            sSQL &= ") "
        End If

        ' In SQL Server, null test dates sort before all others, so undated orders appear at the
        ' top.
        sSQL &= " order by a.test_dt, b.last_name, b.first_name "

        Dim dbreader1 As SqlDataReader
        ' A second connection is used for the detail query because this reader stays open for the
        ' whole loop.
        dbreader1 = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        While dbreader1.Read

            Dim dbrow As C1.Win.C1FlexGrid.Row

            Dim dbreader2 As SqlDataReader
            Dim sResult As String = ""
            Dim sOrderSQL As String = "select description, indication, option_description from patient_orders_detail a, orders b "
            sOrderSQL &= " where patient_id = " + intNullToEmpty(dbreader1("patient_id")).ToString
            sOrderSQL &= " and patient_order_id = " + CStr(dbreader1("patient_order_id"))
            sOrderSQL &= " and a.order_id = b.order_id "
            dbreader2 = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sOrderSQL)
            While dbreader2.Read()
                Dim sIndication As String = ""
                If sNullToEmpty(dbreader2("indication")) <> "" Then
                    sIndication = ", Indication: " + sNullToEmpty(dbreader2("indication"))
                End If

                Dim sOptionDescription As String = ""
                If sNullToEmpty(dbreader2("option_description")) <> "" Then
                    sOptionDescription = ", " + sNullToEmpty(dbreader2("option_description"))
                End If

                ' Each detail becomes "description, option, Indication: text", with the empty
                ' parts left out. Details are joined by line feeds, e.g. "Chest, PA view,
                ' Indication: cough" then "Knee" on the next line.
                If sResult = "" Then
                    sResult = sNullToEmpty(dbreader2("description")) + sOptionDescription + sIndication
                Else
                    sResult &= vbLf + sNullToEmpty(dbreader2("description")) + sOptionDescription + sIndication
                End If
            End While
            dbreader2.Close()

            dbrow = fgOrders.Rows.Add
            dbrow.Item(0) = CStr(dbreader1("patient_order_id"))
            ' The date cell is left blank unless the year is after 1900.
            If dtNullToEmpty(dbreader1("test_dt")).Year > 1900 Then
                dbrow.Item("test_date") = dtNullToEmpty(dbreader1("test_dt"))
            End If
            dbrow.Item("name") = sNullToEmpty(dbreader1("last_name")) + ", " + sNullToEmpty(dbreader1("first_name"))
            dbrow.Item("order") = sResult
            dbrow.Item("type") = sNullToEmpty(dbreader1("order_type"))
            dbrow.Item("status") = sNullToEmpty(dbreader1("status"))
        End While

        dbreader1.Close()

        ' Grows each row's height to fit the multi-line order text built above.
        fgOrders.AutoSizeRows()

    End Sub

    Private Sub pbPrintOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPrintOrder.Click
        Dim sTitle As String = "Patient Orders"
        ' Three blank lines, the tab-indented title and the short-format date, then three blank
        ' lines, form the page header.
        Dim strHeader As String = vbCrLf + vbCrLf + vbCrLf + vbTab + sTitle + vbCrLf + vbTab + Format(DateTime.Now, "d") + vbCrLf + vbCrLf + vbCrLf

        With Me.fgOrders
            .PrintParameters.PrintDocument.DefaultPageSettings.Landscape = False
            .PrintParameters.Header = strHeader
            ' The grid's printing fills {0} and {1} with the page number and page count.
            .PrintParameters.Footer = vbTab + "Page {0} of {1}"
            .PrintParameters.PrintGridFlags = C1.Win.C1FlexGrid.PrintGridFlags.ActualSize
        End With

        Dim preview As C1PrintPreviewDialog = New C1PrintPreviewDialog()
        preview.Document = Me.fgOrders.PrintParameters.PrintDocument
        ' The preview controls and toolbars not used for printing this grid are hidden.
        preview.PrintPreviewControl.NavigationPanelVisible = False
        preview.PrintPreviewControl.PreviewTextSearchPanel.Visible = False
        preview.PrintPreviewControl.StatusBarVisible = False
        preview.PrintPreviewControl.ToolBars.File.Open.Visible = False
        preview.PrintPreviewControl.ToolBars.File.Reflow.Visible = False
        preview.PrintPreviewControl.ToolBars.Navigation.HistoryPrev.Visible = False
        preview.PrintPreviewControl.ToolBars.Navigation.HistoryNext.Visible = False
        preview.PrintPreviewControl.ToolBars.Page.ToolStrip.Visible = False
        preview.PrintPreviewControl.ToolBars.Text.ToolStrip.Visible = False
        preview.PrintPreviewControl.ToolBars.Zoom.DropZoomFactor.Visible = False
        preview.PrintPreviewControl.ToolBars.Zoom.ZoomFactor.Visible = False
        preview.PrintPreviewControl.ToolBars.Zoom.ZoomTool.Visible = False

        ' When the global scheduler flag is set, the preview is made topmost so that it stays
        ' above other windows.
        If gCallFromScheduler Then
            preview.TopMost = True
        End If

        preview.ShowDialog()
        ' The dialog shown with ShowDialog is released here once the user closes it.
        preview.Dispose()
    End Sub

    Private Sub pbSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbSearch.Click
        Populate()
    End Sub

End Class
