' Stands in for ComponentOne's print preview dialog (C1.Win.C1Preview.C1PrintPreviewDialog): the Windows
' Forms PrintPreviewDialog shows the document; the preview pane's panel and toolbar settings the screens
' make (hiding items of a richer toolbar this dialog does not have) are accepted.

Namespace C1.Win.C1Preview

    Public Class C1PrintPreviewDialog
        Inherits PrintPreviewDialog

        Private ReadOnly _pane As New PreviewPane()

        ''' <summary>The settings of the preview pane (the dialog's own preview control is the base class's).</summary>
        Public Shadows ReadOnly Property PrintPreviewControl As PreviewPane
            Get
                Return _pane
            End Get
        End Property

        ''' <summary>Mono's preview leaves its own print controller on the document: the default one is put back, so a next preview of the same document shows its pages.</summary>
        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            If Document IsNot Nothing Then Document.PrintController = New Drawing.Printing.StandardPrintController()
            MyBase.OnFormClosed(e)
        End Sub
    End Class

    Public Class PreviewPane
        Public Property NavigationPanelVisible As Boolean = True
        Public Property StatusBarVisible As Boolean = True
        Public ReadOnly Property PreviewTextSearchPanel As New PreviewItem()
        Public ReadOnly Property ToolBars As New PreviewToolBars()
    End Class

    ''' <summary>A panel, button or toolbar of the preview that can be hidden.</summary>
    Public Class PreviewItem
        Public Property Visible As Boolean = True
    End Class

    Public Class PreviewToolBars
        Public ReadOnly Property File As New FileToolBar()
        Public ReadOnly Property Navigation As New NavigationToolBar()
        Public ReadOnly Property Page As New ToolBarItems()
        Public ReadOnly Property Text As New ToolBarItems()
        Public ReadOnly Property Zoom As New ZoomToolBar()
    End Class

    Public Class ToolBarItems
        Public ReadOnly Property ToolStrip As New PreviewItem()
    End Class

    Public Class FileToolBar
        Public ReadOnly Property Open As New PreviewItem()
        Public ReadOnly Property Reflow As New PreviewItem()
    End Class

    Public Class NavigationToolBar
        Public ReadOnly Property HistoryPrev As New PreviewItem()
        Public ReadOnly Property HistoryNext As New PreviewItem()
    End Class

    Public Class ZoomToolBar
        Public ReadOnly Property DropZoomFactor As New PreviewItem()
        Public ReadOnly Property ZoomFactor As New PreviewItem()
        Public ReadOnly Property ZoomTool As New PreviewItem()
    End Class

End Namespace
