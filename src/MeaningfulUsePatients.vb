' Shows the patients returned by a measure's SQL query in a grid. The constructor puts the measure
' text in its box, then runs the query against the shared connection, binds the first result
' table, numbers each row header and shows how many rows the grid holds.
Imports Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.swdbhelper

Public Class MeaningfulUsePatients
    Public Sub New(ByVal Measure As String, ByVal MeasureSQL As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.txtMeasure.Text = Measure
        LoadPatients(MeasureSQL)
    End Sub

    Private Sub LoadPatients(ByVal MeasureSQL As String)

        Dim dsPatients As DataSet

        dsPatients = dbHelper.ExecuteDataset(melralin.solutions.globals.swglobals.gDBConnection1, CommandType.Text, MeasureSQL)
        dgvResults.DataSource = dsPatients.Tables(0)
        dgvResults.Refresh()

        For Each DataRow As DataGridViewRow In dgvResults.Rows
            ' Row headers are numbered from 1, so the row at index 0 is labelled "1" and the tenth
            ' row "10".
            DataRow.HeaderCell.Value = (DataRow.Index + 1).ToString
        Next

        Me.txtCount.Text = dgvResults.Rows.Count.ToString

    End Sub
End Class
