Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO
Imports System.Resources
Imports Xunit
Imports C1.Win.C1FlexGrid

Public Class GridTests

    ''' <summary>A grid whose mouse handling a test can drive.</summary>
    Private Class ClickableGrid
        Inherits C1FlexGrid

        Public Sub ClickAt(ByVal x As Integer, ByVal y As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    ''' <summary>Rows 20 pixels high: the header row spans y 0-19, data row 1 spans 20-39.</summary>
    Private Shared Function NewGrid(ByVal columnInfo As String) As ClickableGrid
        Dim grid As New ClickableGrid() With {.Size = New Size(400, 200), .ColumnInfo = columnInfo}
        grid.Rows.DefaultSize = 20
        Return grid
    End Function

    <Fact>
    Public Sub ColumnInfoGivesNamedTypedColumnsUnderTheHeaderRow()
        ' The form Designer's own layout string (frmOpenDirectEmail) and this project's format with FixedRows.
        Using designer As C1FlexGrid = NewGrid("3,0,0,0,0,115,Columns:0{Width:524;Name:""attachment"";Caption:""Attachment"";}" & vbTab &
                                             "1{Visible:False;}" & vbTab & "2{Width:77;Name:""directory"";Caption:""directory"";Visible:False;}" & vbTab)
            Assert.Equal(3, designer.Cols.Count)
            Assert.Equal(1, designer.Rows.Count)
            Assert.Equal("Attachment", designer(0, "attachment"))
            Assert.Equal(524, designer.Cols("attachment").Width)
            Assert.False(designer.Cols("directory").Visible)
        End Using
        Using noHeader As C1FlexGrid = NewGrid("2,FixedRows:0,Columns:0{Name:""start_date"";DataType:System.DateTime;}" & vbLf & "1{Name:""refusal"";}")
            noHeader.Rows.Count = 0
            Dim first As Row = noHeader.Rows.Add()
            Assert.Equal(0, first.Index)
            first("start_date") = "2024-03-05"
            Assert.Equal(New Date(2024, 3, 5), noHeader(0, 0))
            Assert.Equal("", noHeader.Cols("refusal").Caption & "")
        End Using
    End Sub

    <Fact>
    Public Sub RowsCountFromTheHeaderAndFollowInsertsAndRemovals()
        Using grid As C1FlexGrid = NewGrid("2,Columns:0{Name:""id"";Caption:""ID"";}" & vbTab & "1{Name:""name"";Caption:""Name"";}")
            For Each name As String In {"a", "b", "c"}
                grid.Rows.Add()("name") = name
            Next
            Dim inserted As Row = grid.Rows.Insert(1)
            inserted(0) = 7
            Assert.Equal(5, grid.Rows.Count)
            Assert.Equal(Of Object)({"Name", Nothing, "a", "b", "c"}, grid.Rows.Cast(Of Row)().Select(Function(r) r("name")).ToArray())
            Assert.Equal(7, grid.Rows(1)(0))
            grid.Row = 4
            grid.Rows.Remove(2)
            Assert.Equal("b", grid(2, 1))
            Assert.Equal(3, grid.Rows(3).Index)
            Assert.Equal(-1, grid.Row)
            grid.Rows.RemoveRange(1, grid.Rows.Count - 1)
            Assert.Equal(1, grid.Rows.Count)
            Assert.Equal("ID", grid.Cols(0).Caption)
            Assert.Throws(Of ArgumentException)(Sub() grid(0, "missing") = 1)
        End Using
    End Sub

    <Fact>
    Public Sub DataCellsTakeTheColumnType()
        ' Reminders puts "" in its Boolean column and an Integer id in a String column it later adds to SQL text.
        Using grid As C1FlexGrid = NewGrid("2,Columns:0{Name:""decision_id"";DataType:System.String;}" & vbTab & "1{Name:""sent"";DataType:System.Boolean;}")
            Dim r As Row = grid.Rows.Add()
            r(0) = -1
            r(1) = ""
            Assert.Equal("-1", r(0))
            Assert.Null(r(1))
            Assert.False(r(1) = True)
            r(1) = "True"
            Assert.Equal(True, r(1))
        End Using
    End Sub

    <Fact>
    Public Sub BeforeEditCanStopACheckBoxChange()
        Using grid As ClickableGrid = NewGrid("2,Columns:0{Name:""select"";Width:30;DataType:System.Boolean;}" & vbTab & "1{Name:""name"";Width:200;AllowEditing:False;}")
            grid.Rows.Add()
            Dim cancel As Boolean = True
            Dim edited As New List(Of String)
            AddHandler grid.BeforeEdit, Sub(s, e)
                                            edited.Add("before " & e.Row & "," & e.Col)
                                            e.Cancel = cancel
                                        End Sub
            AddHandler grid.AfterEdit, Sub(s, e) edited.Add("after " & e.Row & "," & e.Col)
            grid.ClickAt(10, 25)
            Assert.Null(grid(1, "select"))
            Assert.Equal(1, grid.Row)
            cancel = False
            grid.ClickAt(10, 25)
            Assert.Equal(True, grid(1, "select"))
            grid.ClickAt(100, 25)
            Assert.Equal({"before 1,0", "before 1,0", "after 1,0"}, edited)
        End Using
    End Sub

    <Fact>
    Public Sub CellButtonClickTellsTheRowAndColumn()
        Using grid As ClickableGrid = NewGrid("3,Columns:0{Name:""measure"";Width:100;}" & vbTab & "1{Name:""den"";Width:60;ComboList:""..."";}" & vbTab & "2{Name:""sql"";Visible:False;}")
            grid.ShowButtons = ShowButtonsEnum.Always
            grid.Rows.Add()
            grid.Rows.Add()
            Dim clicks As New List(Of String)
            AddHandler grid.CellButtonClick, Sub(s, e) clicks.Add(e.Row & "," & e.Col)
            grid.ClickAt(110, 45)
            grid.ClickAt(150, 45)
            Assert.Equal({"2,1"}, clicks)
            Assert.Equal(2, grid.Row)
        End Using
    End Sub

    ''' <summary>Each screen's .resx gives its grids the columns its code reads and writes (by name, and by index up to the count).</summary>
    <Fact>
    Public Sub ScreenGridsHaveTheColumnsTheirCodeUses()
        Dim screens(,) As String = {
            {"ChiroIntakePatients", "fgPatientList", "8", "select Patient Date_of_Birth Address candidate_id candidate_data create_dt Phone"},
            {"DirectEmail", "fgInbox", "8", "check paperclip direct_email_id in_out from subject date message"},
            {"DirectEmail", "fgOutbox", "8", "check paperclip direct_email_id in_out to_email subject date message"},
            {"DirectEmail", "fgBin", "7", "paperclip direct_email_id in_out sender subject date message"},
            {"GenerateOrdersList", "fgOrders", "6", "test_date name order type status"},
            {"GeneratePatientLists", "fgQueryCodes", "3", ""},
            {"GeneratePatientLists", "fgAvailableCodes", "3", ""},
            {"HealthSurveillance", "fgReports", "6", ""},
            {"MeaningfulUseStatistics", "fgMeaningfulUse", "9", ""},
            {"QualityReporting", "fgQualityMetrics", "8", ""},
            {"Reminders", "fgReminderList", "12", "SentByPreference ContactPref date"},
            {"SendDirectEmail", "fgAttachment", "2", "attachment fileName"},
            {"SurveillanceReportGen", "fgResults", "6", "patient_id visit_id"},
            {"VacReport", "fgReports", "6", ""},
            {"VacReportEdit", "fgVaccinations", "7", "patient_id vaccination_id administering_provider_id"},
            {"VacReportEdit", "fgOBX", "7", "financial_class start_date vaccination_id uncertain_formulation_cvx code_value disease_immunity refusal"},
            {"ViewCCDA", "fgSelections", "3", "check section innerxml"}}
        Dim screensAssembly As Reflection.Assembly = GetType(melralin.solutions.chirowrite.officeactivities.VacReport).Assembly
        For i As Integer = 0 To screens.GetLength(0) - 1
            Dim resources As New ResourceManager("melralin.solutions.chirowrite.officeactivities." & screens(i, 0), screensAssembly)
            Using grid As New C1FlexGrid() With {.ColumnInfo = resources.GetString(screens(i, 1) & ".ColumnInfo"),
                                                 .StyleInfo = resources.GetString(screens(i, 1) & ".StyleInfo")}
                Assert.Equal(CInt(screens(i, 2)), grid.Cols.Count)
                For Each name As String In screens(i, 3).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Assert.Equal(name, grid.Cols(name).Name)
                Next
            End Using
        Next
        ' Screens whose constructors need no database find their resources under their own type.
        For Each screen As Form In {New melralin.solutions.chirowrite.officeactivities.HealthSurveillance(),
                                    New melralin.solutions.chirowrite.officeactivities.HealthSurveillanceReport(),
                                    New melralin.solutions.chirowrite.officeactivities.VacReport()}
            screen.Dispose()
        Next
    End Sub

End Class
