''' <summary>
''' Data set of the reminders report: one row per patient to remind, with the patient's contact
''' details.
''' </summary>
Public Class RemindersDataSet
    Inherits DataSet

    Public ReadOnly remindersTable As New remindersTableDataTable

    Public Sub New()
        MyBase.New("RemindersDataSet")
        Tables.Add(remindersTable)
    End Sub

    Public Class remindersTableDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("remindersTable")
            For Each column As String In New String() {"patientId", "lastName", "firstName", "contactPref", "address", "reason", "phone"}
                Columns.Add(column, GetType(String))
            Next
        End Sub

        Public Sub AddremindersTableRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

End Class
