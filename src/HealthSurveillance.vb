' Lists surveillance report runs whose run time falls in a date range picked with two date
' pickers, showing them in a grid. LoadComplete sets up the pickers, moves the start back a year
' and does the first load. Later changes to either picker reload the grid, but only once the
' bIntialized flag is set, so setup changes do not query early. Reports created from the New
' button also reload the grid through their updateReports event.
Imports C1.Win.C1FlexGrid
Imports Melralin.Solutions
Imports Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper

Public Class HealthSurveillance

    Dim bIntialized As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        dtpFromDate.bInitializing = False
        dtpFromDate.bStayFalse = False
        dtpFromDate.Format = DateTimePickerFormat.Short
        dtpFromDate.bSkipValueChangedFormating = True
        dtpToDate.bInitializing = False
        dtpToDate.bStayFalse = False
        dtpToDate.Format = DateTimePickerFormat.Short
        dtpToDate.bSkipValueChangedFormating = True


        ' This fires dtpFromDate_ValueChanged, but bIntialized is still False, so the grid is
        ' filled only once, by the next line.
        dtpFromDate.Value = dtpFromDate.Value.AddYears(-1)

        PopulateReports()

        bIntialized = True

    End Function

    Public Sub PopulateReports()
        Dim y As Row

        Dim reportDate As DateTime
        Dim reader As SqlClient.SqlDataReader
        Dim dtPreviousDate As Date

        ' The end bound is the day after the chosen end date. For example, an end date of the 10th
        ' queries up to the 11th, so runs at any time on the 10th still match.
        dtPreviousDate = dtpToDate.Value.AddDays(1)

        Dim strSQL As String = "SELECT run_dt, description, report_filename, diagnosis_codes FROM surveillance_reports"

        Dim strFromDate, strToDate As String

        ' The "u" format begins with yyyy-MM-dd, so the first 10 characters keep only the date
        ' part.
        strFromDate = dtpFromDate.Value.Date.ToString("u").Substring(0, 10)
        strToDate = dtPreviousDate.ToString("u").Substring(0, 10)

        strSQL += " WHERE run_dt between '" + strFromDate + "' AND '" + strToDate + "'"
        strSQL += " ORDER BY run_dt ASC"

        ' Row 0 is kept and every row after it is cleared. With only that row present, the count
        ' to remove is zero.
        fgReports.Rows.RemoveRange(1, fgReports.Rows.Count - 1)

        Try
            reader = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, strSQL)
        Catch ex As Exception
            MessageBox.Show("Where was an error reading the previous report data.")
            If reader IsNot Nothing Then
                reader.Close()
            End If
            Return
        End Try

        Try
        While reader.Read
            ' A NULL in a text column makes CStr throw, but the Finally block still closes the
            ' reader.
            reportDate = reader.GetDateTime(0)

            y = fgReports.Rows.Add

            y.Item(1) = reportDate.Date.ToShortDateString
            y.Item(2) = reportDate.ToShortTimeString
            y.Item(3) = CStr(reader.Item("report_filename"))
            y.Item(4) = CStr(reader.Item("description"))
            y.Item(5) = CStr(reader.Item("diagnosis_codes"))
        End While
        Finally
            reader.Close()
        End Try

        fgReports.Styles.Normal.WordWrap = True
        ' Word wrap plus row autosizing lets long description and diagnosis code text show as
        ' taller rows.
        fgReports.AutoSizeRows()
    End Sub


    Private Sub pbNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbNew.Click
        Dim frmReport As New HealthSurveillanceReport

        CenterMdiWindow(frmReport)
        frmReport.Show()

        ' When the new report form raises updateReports, this grid reloads with the current date
        ' range.
        AddHandler frmReport.updateReports, AddressOf PopulateReports

    End Sub

    Private Sub dtpFromDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFromDate.ValueChanged
        ' The start date is kept strictly before the end date. If it is not, the end date is
        ' pushed to one day after the start.
        If dtpFromDate.Value < dtpToDate.Value Then
            If bIntialized Then
                PopulateReports()
            End If
        Else
            dtpToDate.Value = dtpFromDate.Value.AddDays(1)
            If bIntialized Then
                PopulateReports()
            End If
        End If
    End Sub


    Private Sub dtpToDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpToDate.ValueChanged
        If dtpFromDate.Value < dtpToDate.Value Then
            If bIntialized Then
                PopulateReports()
            End If
        Else
            ' Pulls the start date back one day so it stays before the end date.
            dtpFromDate.Value = dtpToDate.Value.AddDays(-1)
            If bIntialized Then
                PopulateReports()
            End If
        End If
    End Sub

    Private Sub cmbOffice_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If bIntialized Then
            PopulateReports()
        End If
    End Sub

End Class
