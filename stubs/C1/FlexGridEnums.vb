' Stands in for the settings enums of ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid) that the screens'
' Designer files and code set: only the values they name, plus each enum's default.

Namespace C1.Win.C1FlexGrid

    ''' <summary>Row: a click selects the whole row and the whole row is highlighted.</summary>
    Public Enum SelectionModeEnum
        [Default] = 0
        Row = 3
    End Enum

    Public Enum AllowResizingEnum
        None = 0
        Columns = 1
    End Enum

    Public Enum AllowDraggingEnum
        None = 0
        Columns = 1
    End Enum

    Public Enum AllowSortingEnum
        None = 0
        [Default] = 1
    End Enum

    ''' <summary>RestrictCols: rows whose AllowMerging is True show runs of equal cells as one.</summary>
    Public Enum AllowMergingEnum
        None = 0
        RestrictCols = 1
    End Enum

    Public Enum VisualStyle
        Custom = 0
        System = 1
    End Enum

    ''' <summary>Cell buttons (a column whose ComboList is "...") show on the current row or on every row.</summary>
    Public Enum ShowButtonsEnum
        WithFocus = 0
        Always = 1
    End Enum

    ''' <summary>ActualSize prints at screen size; otherwise a grid wider than the page is scaled to fit.</summary>
    <Flags>
    Public Enum PrintGridFlags
        None = 0
        ActualSize = 1
    End Enum

    <Flags>
    Public Enum ClearFlags
        Content = 1
        UserData = 4
    End Enum

    ''' <summary>Scale: a cell image is stretched to the cell, keeping its proportions.</summary>
    Public Enum ImageAlignEnum
        LeftCenter = 0
        Scale = 1
    End Enum

End Namespace
