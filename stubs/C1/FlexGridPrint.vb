' Stands in for ComponentOne's C1FlexGrid printing (the grid's PrintParameters, C1.Win.C1FlexGrid.GridPrinter):
' a System.Drawing.Printing.PrintDocument that prints the grid's header rows and visible data rows page by
' page, between the Header and Footer texts. With PrintGridFlags.ActualSize the grid prints at screen size and
' the columns that don't fit go onto further pages, each band of columns with all its rows. Each text line is
' "left<TAB>centre<TAB>right"; in the footer {0} is the page number and {1} the number of pages.
Imports System.Drawing.Printing

Namespace C1.Win.C1FlexGrid

    Public Class GridPrinter
        Private ReadOnly _grid As C1FlexGrid
        Private WithEvents _document As PrintDocument
        Private _pages As List(Of List(Of Integer))
        Private _bands As List(Of List(Of Integer))
        Private _page As Integer

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public Property Header As String
        Public Property Footer As String
        Public Property PrintGridFlags As PrintGridFlags

        Public ReadOnly Property PrintDocument As PrintDocument
            Get
                If _document Is Nothing Then _document = New PrintDocument() With {.DocumentName = _grid.Name}
                Return _document
            End Get
        End Property

        Private Sub Document_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles _document.BeginPrint
            _pages = Nothing
            _page = 0
        End Sub

        Private Sub Document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles _document.PrintPage
            Dim g As Graphics = e.Graphics
            Dim bounds As Rectangle = e.MarginBounds
            ' Header and footer text is drawn in the grid's own font here, while C1FlexGrid's
            ' print settings take separate HeaderFont and FooterFont values for them.
            Dim font As Font = _grid.Font
            Dim headerHeight As Integer = TextBlockHeight(g, Header, font)
            Dim footerHeight As Integer = TextBlockHeight(g, Footer, font)

            Dim actualSize As Boolean = (PrintGridFlags And PrintGridFlags.ActualSize) <> 0
            Dim visibleCols As New List(Of Integer)
            For c As Integer = 0 To _grid.Cols.Count - 1
                If _grid.Cols(c).Visible Then visibleCols.Add(c)
            Next
            Dim total As Integer = visibleCols.Sum(Function(c) _grid.BaseWidth(c))
            Dim scale As Single = 1
            If Not actualSize AndAlso total > bounds.Width Then scale = CSng(bounds.Width / total)
            If _pages Is Nothing Then
                _pages = Paginate(CInt((bounds.Height - headerHeight - footerHeight) / scale))
                _bands = Split(visibleCols, AddressOf _grid.BaseWidth, If(actualSize, bounds.Width, Integer.MaxValue))
            End If

            ' Pages go band by band: every row page of the first columns, then of the next ones.
            Dim cols As List(Of Integer) = _bands(_page \ _pages.Count)
            Dim lefts As New List(Of Integer)
            Dim widths As New List(Of Integer)
            Dim x As Integer = 0
            For Each c As Integer In cols
                lefts.Add(x)
                widths.Add(_grid.BaseWidth(c))
                x += _grid.BaseWidth(c)
            Next

            DrawTextBlock(g, Header, font, New Rectangle(bounds.Left, bounds.Top, bounds.Width, headerHeight), Nothing)
            Dim state As Drawing2D.GraphicsState = g.Save()
            g.TranslateTransform(bounds.Left, bounds.Top + headerHeight)
            g.ScaleTransform(scale, scale)
            Dim y As Integer = 0
            For Each r As Integer In FixedRows()
                _grid.DrawRow(g, r, 0, y, cols, lefts, widths, True)
                y += _grid.RowHeight(r)
            Next
            For Each r As Integer In _pages(_page Mod _pages.Count)
                _grid.DrawRow(g, r, 0, y, cols, lefts, widths, True)
                y += _grid.RowHeight(r)
            Next
            g.Restore(state)
            DrawTextBlock(g, Footer, font, New Rectangle(bounds.Left, bounds.Bottom - footerHeight, bounds.Width, footerHeight),
                          New Object() {_page + 1, _pages.Count * _bands.Count})
            _page += 1
            e.HasMorePages = _page < _pages.Count * _bands.Count
        End Sub

        Private Function FixedRows() As List(Of Integer)
            Dim result As New List(Of Integer)
            For r As Integer = 0 To Math.Min(_grid.Rows.Fixed, _grid.Rows.Count) - 1
                If _grid.Rows(r).Visible Then result.Add(r)
            Next
            Return result
        End Function

        ''' <summary>The visible data rows split into pages of the given height (header rows repeat on each page).</summary>
        Private Function Paginate(ByVal pageHeight As Integer) As List(Of List(Of Integer))
            Dim room As Integer = pageHeight
            For Each r As Integer In FixedRows()
                room -= _grid.RowHeight(r)
            Next
            Dim rows As New List(Of Integer)
            For r As Integer = _grid.Rows.Fixed To _grid.Rows.Count - 1
                If _grid.Rows(r).Visible Then rows.Add(r)
            Next
            Return Split(rows, AddressOf _grid.RowHeight, room)
        End Function

        ''' <summary>The items in order, split into runs whose sizes add up to no more than the room (at least one item a run).</summary>
        Private Shared Function Split(ByVal items As List(Of Integer), ByVal size As Func(Of Integer, Integer), ByVal room As Integer) As List(Of List(Of Integer))
            Dim runs As New List(Of List(Of Integer))
            Dim current As New List(Of Integer)
            runs.Add(current)
            Dim used As Integer = 0
            For Each item As Integer In items
                Dim itemSize As Integer = size(item)
                If current.Count > 0 AndAlso used + itemSize > room Then
                    current = New List(Of Integer)
                    runs.Add(current)
                    used = 0
                End If
                current.Add(item)
                used += itemSize
            Next
            Return runs
        End Function

        Private Shared Function Lines(ByVal text As String) As String()
            If String.IsNullOrEmpty(text) Then Return New String() {}
            Return text.Replace(vbCr, "").Split(ControlChars.Lf)
        End Function

        Private Shared Function TextBlockHeight(ByVal g As Graphics, ByVal text As String, ByVal font As Font) As Integer
            Return CInt(Math.Ceiling(Lines(text).Length * font.GetHeight(g)))
        End Function

        Private Shared Sub DrawTextBlock(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal area As Rectangle, ByVal args() As Object)
            Dim lineHeight As Single = font.GetHeight(g)
            Dim y As Single = area.Top
            Dim aligns() As StringAlignment = {StringAlignment.Near, StringAlignment.Center, StringAlignment.Far}
            For Each line As String In Lines(text)
                If args IsNot Nothing Then line = String.Format(line, args)
                Dim parts() As String = line.Split(ControlChars.Tab)
                For i As Integer = 0 To Math.Min(parts.Length, 3) - 1
                    If parts(i) = "" Then Continue For
                    Using f As New StringFormat() With {.Alignment = aligns(i)}
                        g.DrawString(parts(i), font, Brushes.Black, New RectangleF(area.Left, y, area.Width, lineHeight), f)
                    End Using
                Next
                y += lineHeight
            Next
        End Sub
    End Class

End Namespace
