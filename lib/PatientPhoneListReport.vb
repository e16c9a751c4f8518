' Stands in for the maker's patient phone list report class (SchedulerShared.PatientPhoneListReport).
Imports CrystalDecisions.CrystalReports.Engine

Namespace SchedulerShared

    ''' <summary>
    ''' Report class of the patient phone list: parameter @reportingDate; data set
    ''' PatientPhoneListDataSet.
    ''' </summary>
    Public Class PatientPhoneListReport
        Inherits ReportClass

        ''' <summary>
        ''' The name is fixed to the report file and any value set is ignored.
        ''' </summary>
        Public Overrides Property ResourceName() As String
            Get
                Return "PatientPhoneListReport.rpt"
            End Get
            Set(ByVal Value As String)
                ' Do nothing
            End Set
        End Property

    End Class

End Namespace
