' Stands in for CrystalDecisions.CrystalReports.Engine (Crystal Reports): the report document that
' the generated report classes derive from. There is no .rpt file behind a report: it holds the
' data set handed to SetDataSource and the parameter fields its caller names, and the viewer
' (CrystalReportViewer) shows those.
Imports System.ComponentModel
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits Component

        Private ReadOnly _dataDefinition As New DataDefinition
        Private ReadOnly _reportDefinition As New ReportDefinition
        Friend DataSource As DataSet

        Public ReadOnly Property DataDefinition As DataDefinition
            Get
                Return _dataDefinition
            End Get
        End Property

        Public ReadOnly Property ReportDefinition As ReportDefinition
            Get
                Return _reportDefinition
            End Get
        End Property

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            DataSource = dataSet
        End Sub
    End Class

    ''' <summary>The base of the generated report classes, which name their embedded .rpt.</summary>
    Public Class ReportClass
        Inherits ReportDocument

        Public Overridable Property ResourceName As String
    End Class

    Public Class ReportDefinition
        ''' <summary>The five sections of a report: report header, page header, details, report
        ''' footer and page footer.</summary>
        Public ReadOnly Property Sections As New List(Of Section) From {New Section, New Section, New Section, New Section, New Section}
    End Class

    Public Class Section
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New ParameterFieldDefinitions
    End Class

    ''' <summary>The report's parameter fields, by position or by name; a name not seen before adds
    ''' the field.</summary>
    Public Class ParameterFieldDefinitions
        Inherits System.Collections.ObjectModel.Collection(Of ParameterFieldDefinition)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As ParameterFieldDefinition
            Get
                For Each field As ParameterFieldDefinition In Me
                    If String.Equals(field.Name, name, StringComparison.OrdinalIgnoreCase) Then Return field
                Next
                Dim added As New ParameterFieldDefinition(name)
                Add(added)
                Return added
            End Get
        End Property
    End Class

    Public Class ParameterFieldDefinition
        Implements IParameterField

        Public ReadOnly Property Name As String
        Public ReadOnly Property CurrentValues As New ParameterValues

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Sub ApplyCurrentValues(ByVal values As ParameterValues)
            CurrentValues.Clear()
            For Each value As ParameterValue In values
                CurrentValues.Add(value)
            Next
        End Sub
    End Class

End Namespace
