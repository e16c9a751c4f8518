' Stands in for ComponentOne's docking tab control (C1.Win.C1Command.C1DockingTab, C1DockingTabPage): a
' Windows Forms TabControl and its pages; the look settings the Designer sets are kept and not drawn.
Imports System.ComponentModel

Namespace C1.Win.C1Command

    Public Enum TabStyleEnum
        [Default] = 0
        Office2003 = 1
    End Enum

    Public Enum VisualStyle
        Custom = 0
        System = 1
    End Enum

    Public Class C1DockingTab
        Inherits TabControl
        Implements ISupportInitialize

        Public Property TabsSpacing As Integer
        Public Property TabStyle As TabStyleEnum
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1DockingTabPage
        Inherits TabPage
    End Class

End Namespace
