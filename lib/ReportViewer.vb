' Stands in for the maker's scheduler report viewer (SchedulerShared.ReportViewer): a window that shows
' the patient phone list report through the report viewer.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms

Namespace SchedulerShared

    ''' <summary>
    ''' Shows one of the scheduler's printable reports in a report viewer.
    ''' </summary>
    Public Class ReportViewer
        Inherits Form

        Public Enum ReportType
            PatientPhoneListReport
        End Enum

        Friend WithEvents Viewer As CrystalReportViewer

        ''' <summary>
        ''' The arguments come in the order GeneratePatientLists passes them. The phone list reads
        ''' the report type, the two dates (Nothing when the list has no period) and the rows, each
        ''' a String() of patient id, last name, first name, date of birth, sex, address and
        ''' telephone; the other arguments are taken as passed and not read.
        ''' </summary>
        Public Sub New(ByVal type As ReportType, ByVal arg2 As Integer, ByVal arg3 As Integer, ByVal arg4 As Integer,
                       ByVal fromDate As String, ByVal toDate As String, ByVal arg7 As Integer, ByVal arg8 As Object,
                       ByVal arg9 As Object, ByVal arg10 As Integer, ByVal arg11 As Integer, ByVal arg12 As Integer,
                       ByVal arg13 As Integer, ByVal arg14 As Integer, ByVal arg15 As Integer, ByVal rows As ArrayList,
                       ByVal arg17 As Object)
            Viewer = New CrystalReportViewer With {.Dock = DockStyle.Fill, .DisplayGroupTree = False}
            Controls.Add(Viewer)
            ClientSize = New Size(978, 572)
            Text = "Report Viewer"
            If type = ReportType.PatientPhoneListReport Then ShowPatientPhoneList(fromDate, toDate, rows)
        End Sub

        Private Sub ShowPatientPhoneList(ByVal fromDate As String, ByVal toDate As String, ByVal rows As ArrayList)
            Dim report As New PatientPhoneListReport
            Dim phoneList As New DataSet("PatientPhoneListDataSet")
            Dim table As DataTable = phoneList.Tables.Add("PatientTable")
            Dim reportingDate As New ParameterDiscreteValue
            Dim values As New ParameterValues

            For Each column As String In New String() {"patientId", "lastName", "firstName", "dob", "sex", "address", "telephone"}
                table.Columns.Add(column, GetType(String))
            Next
            For Each patient As String() In rows
                table.Rows.Add(patient)
            Next
            If fromDate <> Nothing And toDate <> Nothing Then
                reportingDate.Value = "Reporting Period:  " & fromDate & "  through  " & toDate
            End If
            values.Add(reportingDate)
            report.DataDefinition.ParameterFields("@reportingDate").ApplyCurrentValues(values)
            report.SetDataSource(phoneList)
            Viewer.ReportSource = report
        End Sub

    End Class

End Namespace
