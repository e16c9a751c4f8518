' Stands in for CrystalDecisions.Shared (Crystal Reports): the parameter value and export types
' that the report classes and their callers use.
Namespace CrystalDecisions.Shared

    ''' <summary>A report's parameter field, as the report classes hand it out.</summary>
    Public Interface IParameterField
    End Interface

    Public MustInherit Class ParameterValue
    End Class

    ''' <summary>A single value for a parameter.</summary>
    Public Class ParameterDiscreteValue
        Inherits ParameterValue

        Public Property Value As Object
    End Class

    ''' <summary>The values applied to a parameter field.</summary>
    Public Class ParameterValues
        Inherits System.Collections.ObjectModel.Collection(Of ParameterValue)
    End Class

    ''' <summary>Named by the report classes' toolbox attribute only; nothing is exported.</summary>
    Public Class ExportOptions
    End Class

    ''' <summary>A report request, handed to ICachedReport.GetCustomizedCacheKey.</summary>
    Public Class RequestContext
    End Class

End Namespace
