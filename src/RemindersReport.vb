Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Report class of the patients to remind.
''' Parameter @reportingDate; data set RemindersDataSet.
''' </summary>
Public Class RemindersReport
    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The name is fixed to the embedded report file and any value set is ignored.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "RemindersReport.rpt"
        End Get
        Set(ByVal Value As String)
            ' Do nothing
        End Set
    End Property

End Class
