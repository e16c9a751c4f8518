' Lists vaccination report runs whose run time falls in a date range chosen on the form, showing
' them in a grid. LoadComplete sets up the two date pickers, moves the start back a year and fills
' the grid, then sets the initialized flag so the picker handlers reload the grid only after that.
' The handlers keep the start date before the end date by shifting the other picker a day. The New
' button opens an edit form and subscribes PopulateReports to its updateReports event.
Imports System.Data.SqlClient
Imports Melralin.Solutions.swdbhelper


Public Class VacReport
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
    ''' <summary>
    ''' Stays False during load so picker changes made there do not query the database.
    ''' </summary>
    Dim bIntialized As boolean = False
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'add any other form specific intializations below

    End Sub

    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        dtpFromDate.bInitializing = False
        dtpFromDate.bStayFalse = False
        dtpFromDate.Format = DateTimePickerFormat.[Short]
        dtpFromDate.bSkipValueChangedFormating = True

        dtpToDate.bInitializing = False
        dtpToDate.bStayFalse = False
        dtpToDate.Format = DateTimePickerFormat.[Short]
        dtpToDate.bSkipValueChangedFormating = True

        ' Raises dtpFromDate_ValueChanged, which returns without loading because the flag is still
        ' False.
        dtpFromDate.Value = dtpFromDate.Value.AddYears(-1)

        PopulateReports()
        bIntialized = True
		Return Nothing
	End Function

    

	Sub PopulateReports()
        Dim strSql As String
        Dim dbResults As SqlDataReader
        Dim row As C1.Win.C1FlexGrid.Row
        Dim dDate As Date
        Dim inDate As String
        Dim FromDate As String
        Dim ToDate As String

        Dim inAdjustToDate As DateTime
        ' Adds a day so the upper bound is midnight after the end date, letting reports run at any
        ' time on the end date match.
        inAdjustToDate = dtpToDate.Value.AddDays(1)

        strSql = "SELECT run_dt, report_filename, from_dt, to_dt FROM vaccination_reports"

        ' The "u" format begins with yyyy-MM-dd, so the first 10 characters are just the date.
        FromDate = dtpFromDate.Value.Date.ToString("u").Substring(0, 10)
        ToDate = inAdjustToDate.ToString("u").Substring(0, 10)

        ' BETWEEN is inclusive at both ends.
        strSql = strSql & " WHERE run_dt between '" & FromDate & "' AND '" & ToDate & "'"
        strSql = strSql & " ORDER BY run_dt ASC"

        'Clear Grid
        fgReports.Rows.RemoveRange(1, fgReports.Rows.Count - 1)

        'populate grid
        Try
            dbResults = dbHelper.ExecuteReader(globals.gDBConnection1, CommandType.Text, strSql)
        Catch ex As Exception
            MessageBox.Show("There was an error reading the previous report data.")
            If dbResults IsNot Nothing Then dbResults.Close()
            Exit Sub
        End Try

        ' Grid columns 1 to 5 hold run date, run time, file name, report start and report end;
        ' ordinals 0, 2 and 3 follow the SELECT order.
        Do While dbResults.Read()
            dDate = dbResults.GetDateTime(0)
            row = fgReports.Rows.Add()
             row.Item(1) = dDate.Date.ToShortDateString()
            row.Item(2) = dDate.ToShortTimeString()
            row.Item(3) = CStr(dbResults.Item("report_filename"))
            row.Item(4) = dbResults.GetDateTime(2).ToShortDateString()
            row.Item(5) = dbResults.GetDateTime(3).ToShortDateString()

        Loop

        dbResults.Close()

        fgReports.Styles.Normal.WordWrap = True
        fgReports.AutoSizeRows()

    End Sub

    Private Sub pbNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbNew.Click

        Dim subform As VacReportEdit = New VacReportEdit

        globals.CenterMdiWindow(subform)

        subform.Show()

        ' Each click creates a new form and adds a new subscription to it.
        AddHandler subform.updateReports, AddressOf PopulateReports

    End Sub

    Private Sub dtpFromDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFromDate.ValueChanged
        If dtpFromDate.Value < dtpToDate.Value Then
            If bIntialized = True Then
                Call PopulateReports()
            End If
            Exit Sub
        End If

        ' This assignment raises dtpToDate_ValueChanged, which sees a valid order and reloads when
        ' initialized.
        dtpToDate.Value = dtpFromDate.Value.AddDays(1)

        If bIntialized = True Then
            Call PopulateReports()
        End If

    End Sub

    Private Sub dtpToDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpToDate.ValueChanged
        If dtpFromDate.Value < dtpToDate.Value Then
            If bIntialized = True Then
                Call PopulateReports()
            End If
            Exit Sub
        End If

        ' Mirrors the start handler: the end wins and the start is pulled one day before it.
        dtpFromDate.Value = dtpToDate.Value.AddDays(-1)

        If bIntialized = True Then
            Call PopulateReports()
        End If

    End Sub

    Private Sub cmbOffice_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If bIntialized = True Then Call PopulateReports()
    End Sub

    
 End Class
