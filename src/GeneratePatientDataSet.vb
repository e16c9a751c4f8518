''' <summary>
''' Data set of the patient list report: one row per patient in the list.
''' </summary>
Public Class GeneratePatientDataSet
    Inherits DataSet

    Public ReadOnly PatientTable As New PatientTableDataTable

    Public Sub New()
        MyBase.New("GeneratePatientDataSet")
        Tables.Add(PatientTable)
    End Sub

    Public Class PatientTableDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("PatientTable")
            For Each column As String In New String() {"patientId", "lastName", "firstName", "dob", "sex", "address", "telephone"}
                Columns.Add(column, GetType(String))
            Next
        End Sub

        Public Sub AddPatientTableRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

End Class
