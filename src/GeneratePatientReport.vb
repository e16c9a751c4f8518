Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource

Public Class GeneratePatientReport
    Inherits ReportClass
    ''' <summary>
    ''' The name is fixed to the embedded report file and any value set is ignored.
    ''' </summary>
    Public Overrides Property _
    ResourceName() As String
        Get
            Return "GeneratePatientReport.rpt"
        End Get
        Set(ByVal Value As String)
            ' Do nothing
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Section1 to Section5 map to indexes 0 to 4, so reordering sections in the report file
    ''' changes what each property returns.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

#Region "Parameter Fields"
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_reportingDate() As CrystalDecisions.Shared.IParameterField
        Get
            ' The reporting date must stay the first parameter of the report, since it is read by
            ' index 0.
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property

#End Region

End Class

<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedGeneratePatientReport
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    'Respect these properties on the CachedReportObject.
    'These values are defaults which can be overridden by editing this file.
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            ' Always cacheable; the setter does nothing.
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    'This controls whether subreports of this report will share connections etc. with the main report
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            ' Subreports do not share the main report's logon details; the setter does nothing.
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    'If the CacheTimeout feature is being used, the report will be held in cache for this period of time
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            ' The library default timeout is used, and a value set here is dropped.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim oReport As GeneratePatientReport
        oReport = New GeneratePatientReport
        ' The new report is given this component's site.
        oReport.Site = Me.Site
        Return oReport
    End Function

    'This method will be called to determine whether a cached report can be used for the current report request
    'or a new report must be generated.  For example you can create a report cache which generates a new report
    'for each unique value of a given report parameter.
    'If this method is not overridden, cached reports will be shared and reused among all requests including
    'parameter values, locale etc.

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        ' No custom key is built here, so a cache split by parameter values would have to be keyed
        ' in this method.
        Dim reportKey As String
        reportKey = Nothing
        Return reportKey
    End Function

End Class
