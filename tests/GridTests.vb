Imports System.Resources
Imports Xunit
Imports C1.Win.C1FlexGrid

''' <summary>
''' Builds each grid from the layout strings in the screen's compiled resources rather than from a
''' constructed screen, so a screen needs no database here to have its grid layout checked.
''' </summary>
Public Class GridTests

    ''' <summary>Each screen's .resx gives its grids the columns its code reads and writes (by name, and by index up to the count).</summary>
    <Fact>
    Public Sub ScreenGridsHaveTheColumnsTheirCodeUses()
        ' Each row gives the screen's type name, the grid control's name, the expected column
        ' count, and the space-separated column names the screen's code relies on; an empty fourth
        ' entry checks the count alone.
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
        ' Any type of the screens' assembly serves to locate it, since the resource manager below
        ' looks only in this assembly.
        Dim screensAssembly As Reflection.Assembly = GetType(melralin.solutions.chirowrite.officeactivities.VacReport).Assembly
        For i As Integer = 0 To screens.GetLength(0) - 1
            ' The resource base name is the screens' namespace plus the type name from the first
            ' entry, so a renamed screen makes GetString come back without the layout.
            Dim resources As New ResourceManager("melralin.solutions.chirowrite.officeactivities." & screens(i, 0), screensAssembly)
            ' Assigning ColumnInfo and StyleInfo rebuilds the columns as the designer stored them;
            ' the grid is disposed after each row of the table.
            Using grid As New C1FlexGrid() With {.ColumnInfo = resources.GetString(screens(i, 1) & ".ColumnInfo"),
                                                 .StyleInfo = resources.GetString(screens(i, 1) & ".StyleInfo")}
                ' The third entry is a string, so CInt turns it into the count; for example, fgBin
                ' must come out with 7 columns.
                Assert.Equal(CInt(screens(i, 2)), grid.Cols.Count)
                ' RemoveEmptyEntries turns an empty name list into no iterations, so only the
                ' count is checked for those grids.
                For Each name As String In screens(i, 3).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    ' Passes only when a column with exactly that name exists in the stored
                    ' layout.
                    Assert.Equal(name, grid.Cols(name).Name)
                Next
            End Using
        Next
        ' Screens whose constructors need no database find their resources under their own type.
        For Each screen As Form In {New melralin.solutions.chirowrite.officeactivities.HealthSurveillance(),
                                    New melralin.solutions.chirowrite.officeactivities.HealthSurveillanceReport(),
                                    New melralin.solutions.chirowrite.officeactivities.VacReport()}
            ' Constructing and disposing these forms is the whole check: their constructors must
            ' load their resources under their own type without failing.
            screen.Dispose()
        Next
    End Sub

End Class
