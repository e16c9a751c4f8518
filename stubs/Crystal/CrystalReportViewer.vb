' Stands in for CrystalDecisions.Windows.Forms.CrystalReportViewer (Crystal Reports): instead of
' rendering a .rpt layout it shows the report's name and parameter values, then each table of the
' data set handed to SetDataSource that has rows, as a grid, so a user sees what would print.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly pages As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
        Private _reportSource As Object

        ' Settings the form designer sets; this viewer has no group tree, drill-down or toolbar.
        Public Property ActiveViewIndex As Integer
        Public Property DisplayGroupTree As Boolean
        Public Property EnableDrillDown As Boolean
        Public Property ShowCloseButton As Boolean
        Public Property ShowRefreshButton As Boolean
        Public Property ShowTextSearchButton As Boolean
        Public Property ShowGroupTreeButton As Boolean

        Public Sub New()
            Controls.Add(pages)
        End Sub

        ''' <summary>The report shown; setting it shows the report.</summary>
        Public Property ReportSource As Object
            Get
                Return _reportSource
            End Get
            Set(ByVal value As Object)
                _reportSource = value
                ShowReport()
            End Set
        End Property

        Private Sub ShowReport()
            pages.Controls.Clear()
            Dim report As ReportDocument = TryCast(_reportSource, ReportDocument)
            If report Is Nothing Then Return

            Dim heading As New Label With {.AutoSize = True, .Font = New Font(Font.FontFamily, 11), .Text = report.GetType().Name}
            For Each field As ParameterFieldDefinition In report.DataDefinition.ParameterFields
                Dim values As New List(Of String)
                For Each value As ParameterDiscreteValue In field.CurrentValues
                    values.Add(Convert.ToString(value.Value))
                Next
                heading.Text &= vbCrLf & field.Name & ": " & String.Join(", ", values)
            Next
            pages.Controls.Add(heading)
            pages.SetFlowBreak(heading, True)

            If report.DataSource Is Nothing Then Return
            ' Every row is as tall as the tallest cell, so text of several lines shows whole and the rows
            ' of tables read side by side stay level.
            Dim rowHeight As Integer = 8 + report.DataSource.Tables.Cast(Of DataTable)().SelectMany(Function(t) t.Rows.Cast(Of DataRow)()).
                SelectMany(Function(r) r.ItemArray).Select(Function(v) TextRenderer.MeasureText(Convert.ToString(v), DefaultFont).Height).DefaultIfEmpty(0).Max()
            For Each table As DataTable In report.DataSource.Tables
                If table.Rows.Count > 0 Then
                    Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                       .RowHeadersVisible = False, .AutoGenerateColumns = False}
                    For Each column As DataColumn In table.Columns
                        Dim shown As DataGridViewColumn = If(column.DataType Is GetType(Byte()), New DataGridViewImageColumn, New DataGridViewTextBoxColumn)
                        shown.HeaderText = column.ColumnName
                        shown.DataPropertyName = column.ColumnName
                        shown.Width = TextRenderer.MeasureText(column.ColumnName, DefaultFont).Width + 12
                        For Each row As DataRow In table.Rows
                            shown.Width = Math.Max(shown.Width, TextRenderer.MeasureText(Convert.ToString(row(column)), DefaultFont).Width + 12)
                        Next
                        grid.Columns.Add(shown)
                    Next
                    grid.RowTemplate.Height = rowHeight
                    grid.DataSource = table
                    Dim box As New GroupBox With {.Text = table.TableName, .Height = 56 + rowHeight * table.Rows.Count,
                                                  .Width = Math.Max(TextRenderer.MeasureText(table.TableName, Font).Width + 24,
                                                                    8 + SystemInformation.VerticalScrollBarWidth + grid.Columns.Cast(Of DataGridViewColumn).Sum(Function(c) c.Width))}
                    box.Controls.Add(grid)
                    pages.Controls.Add(box)
                End If
            Next
        End Sub

    End Class

End Namespace
