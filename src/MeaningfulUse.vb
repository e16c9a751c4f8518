''' <summary>
''' Data set of the Meaningful Use and quality measure reports: one table per grid column, each
''' with a single value column, whose rows line up by position, and the logo the Meaningful Use
''' report prints.
''' </summary>
Public Class MeaningfulUse
    Inherits DataSet

    ''' <summary>
    ''' The tables are created with the set and exposed through ReadOnly fields. The constructor
    ''' adds these same instances to Tables, so filling a field fills the table a report reads by
    ''' name.
    ''' </summary>
    Public ReadOnly description As New descriptionDataTable
    Public ReadOnly Eligible As New EligibleDataTable
    Public ReadOnly PerformanceMet As New PerformanceMetDataTable
    Public ReadOnly PerformanceRate As New PerformanceRateDataTable
    Public ReadOnly Thershold As New ThersholdDataTable
    Public ReadOnly Excluded As New ExcludedDataTable
    Public ReadOnly ChiroLogo As New ChiroLogoDataTable

    Public Sub New()
        MyBase.New("MeaningfulUse")
        ' Tables are added in this order, so Tables(0) is description and Tables(6) is ChiroLogo.
        ' Adding two tables with the same name would throw.
        Tables.AddRange(New DataTable() {description, Eligible, PerformanceMet, PerformanceRate, Thershold, Excluded, ChiroLogo})
    End Sub

    Public Class descriptionDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("description")
            ' The only column is String, so counts and rates are stored as text.
            Columns.Add("value", GetType(String))
        End Sub

        ''' <summary>
        ''' The row must come from this table's NewRow. Rows.Add rejects a row that belongs to
        ''' another table, and the other Add helpers here follow the same rule.
        ''' </summary>
        Public Sub AdddescriptionRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class EligibleDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Eligible")
            Columns.Add("value", GetType(String))
        End Sub

        Public Sub AddEligibleRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class PerformanceMetDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("PerformanceMet")
            Columns.Add("value", GetType(String))
        End Sub

        Public Sub AddPerformanceMetRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class PerformanceRateDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("PerformanceRate")
            Columns.Add("value", GetType(String))
        End Sub

        Public Sub AddPerformanceRateRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class ThersholdDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Thershold")
            Columns.Add("value", GetType(String))
        End Sub

        Public Sub AddThersholdRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class ExcludedDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Excluded")
            Columns.Add("value", GetType(String))
        End Sub

        Public Sub AddExcludedRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class ChiroLogoDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ChiroLogo")
            ' Unlike the other tables, its one column, logo, is typed Byte() to hold the logo's
            ' bytes, and there is no Add helper, so rows go through Rows directly.
            Columns.Add("logo", GetType(Byte()))
        End Sub
    End Class

End Class
