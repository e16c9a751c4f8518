' Stands in for ComponentOne's C1FlexGrid control (C1.Win.C1FlexGrid.C1FlexGrid): a painted grid of cells
' that holds rows and columns (the first Rows.Fixed rows are the header), takes its columns from
' ColumnInfo, lets the user select (by row when SelectionMode is Row), edit (text, drop-down lists from
' ComboList, check boxes for Boolean columns) and press cell buttons, raises RowColChange, BeforeEdit,
' AfterEdit and CellButtonClick, sizes rows to their text and prints through PrintParameters.
'
' ColumnInfo format: "<column count>[,FixedRows:<n>],Columns:" followed by one entry per column,
' "<index>{Name:"..";Caption:"..";Width:<pixels>;DataType:<type>;Visible:<True|False>;AllowEditing:..;ComboList:"..";}",
' entries separated by tabs or line breaks. Other numbers before "Columns:" and other keys are ignored;
' without FixedRows the grid has one header row.
Imports System.ComponentModel

Namespace C1.Win.C1FlexGrid

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Private Const DefaultColumnWidth As Integer = 100
        Private Const ButtonWidth As Integer = 20

        Private ReadOnly _rows As RowCollection
        Private ReadOnly _cols As ColumnCollection
        Private _styles As New CellStyleCollection()
        Private _columnInfo As String
        Private _row As Integer = -1
        Private _col As Integer = -1
        Private _rowSel As Integer = -1
        Private _printer As GridPrinter

        ' Layout, worked out again after any change to rows, columns or size.
        Private ReadOnly _vBar As New VScrollBar()
        Private ReadOnly _hBar As New HScrollBar()
        Private _layoutValid As Boolean
        Private _settingBars As Boolean
        Private _topRow As Integer
        Private ReadOnly _visCols As New List(Of Integer)
        Private ReadOnly _colLeft As New List(Of Integer)
        Private ReadOnly _colWidth As New List(Of Integer)
        Private ReadOnly _scrollRows As New List(Of Integer)
        Private _dataArea As Rectangle

        Private _editor As Control
        Private _editOnMouseUp As Boolean
        Private _editRow As Integer
        Private _editCol As Integer

        Public Event RowColChange As EventHandler
        Public Event BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event CellButtonClick(ByVal sender As Object, ByVal e As RowColEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            _rows = New RowCollection(Me)
            _cols = New ColumnCollection(Me)
            _vBar.Dock = DockStyle.Right
            _vBar.Visible = False
            _hBar.Dock = DockStyle.Bottom
            _hBar.Visible = False
            Controls.Add(_vBar)
            Controls.Add(_hBar)
            AddHandler _vBar.ValueChanged, AddressOf ScrollBarMoved
            AddHandler _hBar.ValueChanged, AddressOf ScrollBarMoved
        End Sub

#Region "Settings"

        <Browsable(False)>
        Public ReadOnly Property Rows As RowCollection
            Get
                Return _rows
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Cols As ColumnCollection
            Get
                Return _cols
            End Get
        End Property

        Public Property ColumnInfo As String
            Get
                Return _columnInfo
            End Get
            Set(ByVal value As String)
                ApplyColumnInfo(value)
            End Set
        End Property

        Public Property Styles As CellStyleCollection
            Get
                Return _styles
            End Get
            Set(ByVal value As CellStyleCollection)
                _styles = value
                LayoutChanged()
            End Set
        End Property

        ''' <summary>The style definitions, in the form CellStyleCollection reads.</summary>
        Public Property StyleInfo As String
            Get
                Return _styles.Definition
            End Get
            Set(ByVal value As String)
                Styles = New CellStyleCollection(value)
            End Set
        End Property

        Public Property AllowEditing As Boolean = True
        Public Property SelectionMode As SelectionModeEnum
        ''' <summary>
        ''' AllowResizing, AllowDragging and AllowSorting are only stored in this stub, and nothing
        ''' here reads them. The user therefore cannot resize columns, drag columns or sort by
        ''' clicking a header, all of which C1FlexGrid allows with these settings.
        ''' </summary>
        Public Property AllowResizing As AllowResizingEnum = AllowResizingEnum.Columns
        Public Property AllowDragging As AllowDraggingEnum = AllowDraggingEnum.Columns
        Public Property AllowSorting As AllowSortingEnum = AllowSortingEnum.Default
        Public Property AllowMerging As AllowMergingEnum
        ''' <summary>
        ''' VisualStyle is kept but never read here, so the grid always paints with the colours of
        ''' Styles. C1FlexGrid instead takes its look from the chosen visual style.
        ''' </summary>
        Public Property VisualStyle As VisualStyle
        Public Property ShowButtons As ShowButtonsEnum

        ''' <summary>Drop-down list ("a|b|c") for the edit that is starting; set it in BeforeEdit. It wins over the column's list.</summary>
        Public Property ComboList As String

        Private _extendLastCol As Boolean
        ''' <summary>The last visible column widens to fill the grid.</summary>
        Public Property ExtendLastCol As Boolean
            Get
                Return _extendLastCol
            End Get
            Set(ByVal value As Boolean)
                _extendLastCol = value
                LayoutChanged()
            End Set
        End Property

        Public ReadOnly Property PrintParameters As GridPrinter
            Get
                If _printer Is Nothing Then _printer = New GridPrinter(Me)
                Return _printer
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

#End Region

#Region "Cells and selection"

        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Return GetData(row, col)
            End Get
            Set(ByVal value As Object)
                SetData(row, col, value)
            End Set
        End Property

        Default Public Property Item(ByVal row As Integer, ByVal colName As String) As Object
            Get
                Return GetData(row, _cols.IndexOfName(colName))
            End Get
            Set(ByVal value As Object)
                SetData(row, _cols.IndexOfName(colName), value)
            End Set
        End Property

        ''' <summary>The current row; -1 when none is selected.</summary>
        <Browsable(False)>
        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(ByVal value As Integer)
                SetCursor(value, _col)
            End Set
        End Property

        <Browsable(False)>
        Public Property Col As Integer
            Get
                Return _col
            End Get
            Set(ByVal value As Integer)
                SetCursor(_row, value)
            End Set
        End Property

        ''' <summary>The other end of the selected rows (the current row, as selection is by single row).</summary>
        <Browsable(False)>
        Public Property RowSel As Integer
            Get
                Return _rowSel
            End Get
            Set(ByVal value As Integer)
                _rowSel = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The last row shown in the window (the last header row when no data row shows).</summary>
        <Browsable(False)>
        Public ReadOnly Property BottomRow As Integer
            Get
                EnsureLayout()
                Dim bottom As Integer = -1
                Dim y As Integer = 0
                For r As Integer = 0 To Math.Min(_rows.Fixed, _rows.Count) - 1
                    If _rows(r).Visible Then
                        bottom = r
                        y += RowHeight(r)
                    End If
                Next
                For k As Integer = _topRow To _scrollRows.Count - 1
                    If y >= _dataArea.Height Then Exit For
                    bottom = _scrollRows(k)
                    y += RowHeight(bottom)
                Next
                Return bottom
            End Get
        End Property

        Public Sub SetCellImage(ByVal row As Integer, ByVal col As Integer, ByVal newImage As Image)
            CheckCol(col)
            Dim r As Row = _rows(row)
            If r.Images Is Nothing Then r.Images = New Dictionary(Of Integer, Image)
            r.Images(col) = newImage
            Invalidate()
        End Sub

        Public Function GetCellRange(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As CellRange
            Return New CellRange(Me, row1, col1, row2, col2)
        End Function

        ''' <summary>Content empties the data cells; UserData drops the columns' UserData.</summary>
        Public Sub Clear(ByVal flags As ClearFlags)
            If (flags And ClearFlags.Content) <> 0 Then
                For r As Integer = _rows.Fixed To _rows.Count - 1
                    _rows(r).Values.Clear()
                    _rows(r).Images = Nothing
                Next
            End If
            If (flags And ClearFlags.UserData) <> 0 Then
                For c As Integer = 0 To _cols.Count - 1
                    _cols(c).UserData = Nothing
                Next
            End If
            Invalidate()
        End Sub

        Friend Function GetData(ByVal row As Integer, ByVal col As Integer) As Object
            Dim r As Row = _rows(row)
            CheckCol(col)
            If col < r.Values.Count Then Return r.Values(col)
            Return Nothing
        End Function

        ''' <summary>Data cells take the value converted to the column's DataType; header cells take it as it is.</summary>
        Friend Sub SetData(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
            Dim r As Row = _rows(row)
            CheckCol(col)
            If row >= _rows.Fixed Then value = _cols(col).ConvertValue(value)
            While r.Values.Count <= col
                r.Values.Add(Nothing)
            End While
            r.Values(col) = value
            Invalidate()
        End Sub

        Private Sub CheckCol(ByVal col As Integer)
            If col < 0 OrElse col >= _cols.Count Then Throw New ArgumentOutOfRangeException("col", "Column index " & col & " is out of range.")
        End Sub

        Private Sub SetCursor(ByVal row As Integer, ByVal col As Integer)
            If row < -1 OrElse row >= _rows.Count Then Throw New ArgumentOutOfRangeException("row")
            If col < -1 OrElse col >= _cols.Count Then Throw New ArgumentOutOfRangeException("col")
            Dim changed As Boolean = row <> _row OrElse col <> _col
            _row = row
            _col = col
            _rowSel = row
            If changed Then
                EndEdit(True)
                EnsureVisible(row)
                Invalidate()
                RaiseEvent RowColChange(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>Called by the rows after rows were added, inserted or removed.</summary>
        Friend Sub RowsChanged()
            EndEdit(False)
            LayoutChanged()
            If _row >= _rows.Count Then SetCursor(-1, _col)
            If _rowSel >= _rows.Count Then _rowSel = _row
        End Sub

#End Region

#Region "Sizing"

        Public Sub AutoSizeRows()
            For r As Integer = 0 To _rows.Count - 1
                AutoSizeRow(r)
            Next
        End Sub

        ''' <summary>Makes the row tall enough for the text of its visible cells (wrapped when Styles.Normal.WordWrap is set).</summary>
        Public Sub AutoSizeRow(ByVal row As Integer)
            EnsureLayout()
            Dim wrap As Boolean = row >= _rows.Fixed AndAlso _styles.Normal.WordWrap
            Dim height As Integer = Font.Height
            Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
                For k As Integer = 0 To _visCols.Count - 1
                    Dim text As String = CellText(row, _visCols(k))
                    If text = "" Then Continue For
                    Dim size As SizeF = If(wrap, g.MeasureString(text, Font, Math.Max(1, _colWidth(k) - 4)), g.MeasureString(text, Font))
                    height = Math.Max(height, CInt(Math.Ceiling(size.Height)))
                Next
            End Using
            _rows(row).Height = height + 6
            LayoutChanged()
        End Sub

        Friend Function RowHeight(ByVal row As Integer) As Integer
            Dim h As Integer = _rows(row).Height
            If h >= 0 Then Return h
            Return _rows.DefaultSize
        End Function

        Friend Function BaseWidth(ByVal col As Integer) As Integer
            Dim w As Integer = _cols(col).Width
            If w >= 0 Then Return w
            Return DefaultColumnWidth
        End Function

        Friend Sub LayoutChanged()
            _layoutValid = False
            Invalidate()
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            LayoutChanged()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            LayoutChanged()
        End Sub

        Private Sub EnsureLayout()
            If _layoutValid Then Return
            _layoutValid = True
            _visCols.Clear()
            _colLeft.Clear()
            _colWidth.Clear()
            _scrollRows.Clear()
            Dim totalWidth As Integer = 0
            For c As Integer = 0 To _cols.Count - 1
                If _cols(c).Visible Then
                    _visCols.Add(c)
                    _colWidth.Add(BaseWidth(c))
                    totalWidth += BaseWidth(c)
                End If
            Next
            Dim fixedHeight As Integer = 0
            Dim rowsHeight As Integer = 0
            For r As Integer = 0 To _rows.Count - 1
                If Not _rows(r).Visible Then Continue For
                If r < _rows.Fixed Then
                    fixedHeight += RowHeight(r)
                Else
                    _scrollRows.Add(r)
                    rowsHeight += RowHeight(r)
                End If
            Next

            Dim width As Integer = ClientSize.Width
            Dim height As Integer = ClientSize.Height
            Dim needV As Boolean = fixedHeight + rowsHeight > height
            If needV Then width -= _vBar.Width
            Dim needH As Boolean = totalWidth > width
            If needH Then
                height -= _hBar.Height
                If Not needV AndAlso fixedHeight + rowsHeight > height Then
                    needV = True
                    width -= _vBar.Width
                End If
            End If
            If _extendLastCol AndAlso _visCols.Count > 0 AndAlso totalWidth < width Then
                _colWidth(_colWidth.Count - 1) += width - totalWidth
                totalWidth = width
            End If
            Dim x As Integer = 0
            For k As Integer = 0 To _colWidth.Count - 1
                _colLeft.Add(x)
                x += _colWidth(k)
            Next
            _dataArea = New Rectangle(0, 0, Math.Max(0, width), Math.Max(0, height))

            ' The first data row shown can go as far as the one from which the remaining rows fit.
            Dim room As Integer = height - fixedHeight
            Dim maxTop As Integer = _scrollRows.Count
            Dim used As Integer = 0
            While maxTop > 0 AndAlso used + RowHeight(_scrollRows(maxTop - 1)) <= room
                used += RowHeight(_scrollRows(maxTop - 1))
                maxTop -= 1
            End While
            If maxTop = _scrollRows.Count AndAlso maxTop > 0 Then maxTop -= 1
            _topRow = Math.Max(0, Math.Min(_topRow, maxTop))

            _settingBars = True
            Try
                _vBar.Visible = needV
                If needV Then
                    Dim page As Integer = Math.Max(1, _scrollRows.Count - maxTop)
                    _vBar.Value = 0
                    _vBar.Minimum = 0
                    _vBar.SmallChange = 1
                    _vBar.LargeChange = page
                    _vBar.Maximum = maxTop + page - 1
                    _vBar.Value = _topRow
                End If
                _hBar.Visible = needH
                If needH Then
                    Dim value As Integer = Math.Min(_hBar.Value, Math.Max(0, totalWidth - width))
                    _hBar.Value = 0
                    _hBar.Minimum = 0
                    _hBar.SmallChange = 20
                    _hBar.LargeChange = Math.Max(1, width)
                    _hBar.Maximum = Math.Max(0, totalWidth - 1)
                    _hBar.Value = value
                End If
            Finally
                _settingBars = False
            End Try
        End Sub

        Private ReadOnly Property ScrollX As Integer
            Get
                Return If(_hBar.Visible, _hBar.Value, 0)
            End Get
        End Property

        Private Sub ScrollBarMoved(ByVal sender As Object, ByVal e As EventArgs)
            If _settingBars Then Return
            EndEdit(True)
            _topRow = _vBar.Value
            Invalidate()
        End Sub

        Private Sub SetTopRow(ByVal top As Integer)
            _topRow = Math.Max(0, top)
            _layoutValid = False
            EnsureLayout()
            Invalidate()
        End Sub

        Private Sub EnsureVisible(ByVal row As Integer)
            If Not IsHandleCreated Then Return
            EnsureLayout()
            Dim k As Integer = _scrollRows.IndexOf(row)
            If k < 0 Then Return
            If k < _topRow Then
                SetTopRow(k)
                Return
            End If
            Dim room As Integer = _dataArea.Height - FixedRowsHeight()
            Dim top As Integer = _topRow
            Dim used As Integer = 0
            For i As Integer = top To k
                used += RowHeight(_scrollRows(i))
            Next
            While used > room AndAlso top < k
                used -= RowHeight(_scrollRows(top))
                top += 1
            End While
            If top <> _topRow Then SetTopRow(top)
        End Sub

        Private Function FixedRowsHeight() As Integer
            Dim h As Integer = 0
            For r As Integer = 0 To Math.Min(_rows.Fixed, _rows.Count) - 1
                If _rows(r).Visible Then h += RowHeight(r)
            Next
            Return h
        End Function

#End Region

#Region "Painting"

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            EnsureLayout()
            Dim g As Graphics = e.Graphics
            Using back As New SolidBrush(_styles.EmptyArea.BackColor)
                g.FillRectangle(back, ClientRectangle)
            End Using
            Dim x0 As Integer = -ScrollX
            Dim y As Integer = 0
            For r As Integer = 0 To Math.Min(_rows.Fixed, _rows.Count) - 1
                If Not _rows(r).Visible Then Continue For
                DrawRow(g, r, x0, y, _visCols, _colLeft, _colWidth, False)
                y += RowHeight(r)
            Next
            g.SetClip(New Rectangle(0, y, _dataArea.Width, Math.Max(0, _dataArea.Height - y)))
            For k As Integer = _topRow To _scrollRows.Count - 1
                If y >= _dataArea.Height Then Exit For
                DrawRow(g, _scrollRows(k), x0, y, _visCols, _colLeft, _colWidth, False)
                y += RowHeight(_scrollRows(k))
            Next
            g.ResetClip()
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>Draws one row at y; used for the window and for printed pages.</summary>
        Friend Sub DrawRow(ByVal g As Graphics, ByVal row As Integer, ByVal x0 As Integer, ByVal y As Integer, ByVal cols As List(Of Integer),
                           ByVal lefts As List(Of Integer), ByVal widths As List(Of Integer), ByVal forPrint As Boolean)
            Dim r As Row = _rows(row)
            Dim height As Integer = RowHeight(row)
            Dim isFixed As Boolean = row < _rows.Fixed
            ' Merging in this stub only joins neighbouring cells of the same row that show the
            ' same non-empty text, and only when the grid and the row both allow it. Unlike
            ' C1FlexGrid, cells are never merged down a column.
            Dim merging As Boolean = AllowMerging <> AllowMergingEnum.None AndAlso r.AllowMerging
            Dim k As Integer = 0
            While k < cols.Count
                Dim text As String = CellText(row, cols(k))
                Dim span As Integer = 1
                If merging AndAlso text <> "" Then
                    While k + span < cols.Count AndAlso CellText(row, cols(k + span)) = text
                        span += 1
                    End While
                End If
                Dim width As Integer = 0
                For i As Integer = k To k + span - 1
                    width += widths(i)
                Next
                Dim rect As New Rectangle(x0 + lefts(k), y, width, height)
                Dim col As Integer = cols(k)
                ' Only SelectionMode Row highlights more than the current cell. Every other mode
                ' highlights just the current cell, including the range and list-box modes that
                ' let C1FlexGrid users select several cells or rows. SetCursor also resets RowSel
                ' to the current row on every move.
                Dim selected As Boolean = Not forPrint AndAlso Not isFixed AndAlso row = _row AndAlso
                                          (SelectionMode = SelectionModeEnum.Row OrElse col = _col)
                Dim back As Color = _styles.Normal.BackColor
                Dim fore As Color = _styles.Normal.ForeColor
                If isFixed Then
                    back = _styles.Fixed.BackColor
                    fore = _styles.Fixed.ForeColor
                ElseIf selected Then
                    back = _styles.Highlight.BackColor
                    fore = _styles.Highlight.ForeColor
                ElseIf r.Style IsNot Nothing AndAlso Not r.Style.BackColor.IsEmpty Then
                    back = r.Style.BackColor
                End If
                Using b As New SolidBrush(back)
                    g.FillRectangle(b, rect)
                End Using
                Using p As New Pen(If(isFixed, SystemColors.ControlDark, Color.LightGray))
                    g.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                    g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                End Using
                DrawCellContent(g, rect, row, col, text, fore, isFixed, forPrint)
                k += span
            End While
        End Sub

        Private Sub DrawCellContent(ByVal g As Graphics, ByVal rect As Rectangle, ByVal row As Integer, ByVal col As Integer, ByVal text As String,
                                    ByVal fore As Color, ByVal isFixed As Boolean, ByVal forPrint As Boolean)
            If Not isFixed AndAlso IsCheckColumn(col) Then
                Dim box As New Rectangle(rect.Left + (rect.Width - 13) \ 2, rect.Top + (rect.Height - 13) \ 2, 13, 13)
                ControlPaint.DrawCheckBox(g, box, If(IsTrue(GetData(row, col)), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                Return
            End If
            Dim textRect As Rectangle = rect
            Dim images As Dictionary(Of Integer, Image) = _rows(row).Images
            If images IsNot Nothing AndAlso images.ContainsKey(col) AndAlso images(col) IsNot Nothing Then
                Dim img As Image = images(col)
                If _cols(col).ImageAlign = ImageAlignEnum.Scale Then
                    Dim scale As Double = Math.Min((rect.Width - 2) / img.Width, (rect.Height - 2) / img.Height)
                    Dim w As Integer = CInt(img.Width * scale)
                    Dim h As Integer = CInt(img.Height * scale)
                    g.DrawImage(img, rect.Left + (rect.Width - w) \ 2, rect.Top + (rect.Height - h) \ 2, w, h)
                Else
                    g.DrawImage(img, rect.Left + 2, rect.Top + (rect.Height - img.Height) \ 2, img.Width, img.Height)
                    textRect = New Rectangle(rect.Left + img.Width + 4, rect.Top, Math.Max(0, rect.Width - img.Width - 4), rect.Height)
                End If
            End If
            If Not forPrint AndAlso IsButtonCell(row, col) Then
                Dim button As Rectangle = ButtonRect(rect)
                ControlPaint.DrawButton(g, button, ButtonState.Normal)
                Using f As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    g.DrawString("...", Font, SystemBrushes.ControlText, button, f)
                End Using
                textRect.Width = Math.Max(0, textRect.Width - ButtonWidth)
            End If
            If text = "" Then Return
            Dim value As Object = GetData(row, col)
            Using f As New StringFormat()
                f.LineAlignment = StringAlignment.Center
                f.Alignment = If(Not isFixed AndAlso IsNumber(value), StringAlignment.Far, StringAlignment.Near)
                f.Trimming = StringTrimming.EllipsisCharacter
                If isFixed OrElse Not _styles.Normal.WordWrap Then f.FormatFlags = StringFormatFlags.NoWrap
                textRect.Inflate(-2, 0)
                Using b As New SolidBrush(fore)
                    g.DrawString(text, Font, b, textRect, f)
                End Using
            End Using
        End Sub

        ''' <summary>The cell's text as shown: dates without a time show the date alone; Boolean cells show a check box instead.</summary>
        Friend Function CellText(ByVal row As Integer, ByVal col As Integer) As String
            Dim value As Object = GetData(row, col)
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If row >= _rows.Fixed AndAlso IsCheckColumn(col) Then Return ""
            If TypeOf value Is Date Then
                Dim d As Date = CDate(value)
                If d.TimeOfDay = TimeSpan.Zero Then Return d.ToShortDateString()
                Return d.ToString()
            End If
            Return value.ToString()
        End Function

        Private Shared Function IsNumber(ByVal value As Object) As Boolean
            Return TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse TypeOf value Is Decimal OrElse
                   TypeOf value Is Double OrElse TypeOf value Is Single
        End Function

        Private Shared Function IsTrue(ByVal value As Object) As Boolean
            Return TypeOf value Is Boolean AndAlso CBool(value)
        End Function

#End Region

#Region "Mouse, keyboard and editing"

        Private Function HitRow(ByVal y As Integer) As Integer
            EnsureLayout()
            If y < 0 OrElse y >= _dataArea.Height Then Return -1
            Dim top As Integer = 0
            For r As Integer = 0 To Math.Min(_rows.Fixed, _rows.Count) - 1
                If Not _rows(r).Visible Then Continue For
                top += RowHeight(r)
                If y < top Then Return r
            Next
            For k As Integer = _topRow To _scrollRows.Count - 1
                top += RowHeight(_scrollRows(k))
                If y < top Then Return _scrollRows(k)
            Next
            Return -1
        End Function

        Private Function HitCol(ByVal x As Integer) As Integer
            EnsureLayout()
            If x < 0 OrElse x >= _dataArea.Width Then Return -1
            Dim xx As Integer = x + ScrollX
            For k As Integer = 0 To _visCols.Count - 1
                If xx >= _colLeft(k) AndAlso xx < _colLeft(k) + _colWidth(k) Then Return _visCols(k)
            Next
            Return -1
        End Function

        ''' <summary>Where the cell is in the window (empty when it is not shown).</summary>
        Private Function CellRect(ByVal row As Integer, ByVal col As Integer) As Rectangle
            EnsureLayout()
            Dim k As Integer = _visCols.IndexOf(col)
            If k < 0 Then Return Rectangle.Empty
            Dim top As Integer = FixedRowsHeight()
            Dim pos As Integer = _scrollRows.IndexOf(row)
            If pos < _topRow Then Return Rectangle.Empty
            For i As Integer = _topRow To pos - 1
                top += RowHeight(_scrollRows(i))
            Next
            Return New Rectangle(_colLeft(k) - ScrollX, top, _colWidth(k), RowHeight(row))
        End Function

        Private Shared Function ButtonRect(ByVal cell As Rectangle) As Rectangle
            Return New Rectangle(cell.Right - ButtonWidth - 1, cell.Top + 1, ButtonWidth, Math.Max(0, cell.Height - 3))
        End Function

        Private Function IsCheckColumn(ByVal col As Integer) As Boolean
            Return col >= 0 AndAlso col < _cols.Count AndAlso _cols(col).DataType Is GetType(Boolean)
        End Function

        Private Function IsButtonCell(ByVal row As Integer, ByVal col As Integer) As Boolean
            Return row >= _rows.Fixed AndAlso _cols(col).ComboList = "..." AndAlso (ShowButtons = ShowButtonsEnum.Always OrElse row = _row)
        End Function

        Private Function CanEdit(ByVal row As Integer, ByVal col As Integer) As Boolean
            Return AllowEditing AndAlso row >= _rows.Fixed AndAlso row < _rows.Count AndAlso col >= 0 AndAlso col < _cols.Count AndAlso _cols(col).AllowEditing
        End Function

        ''' <summary>A click selects the cell (its row in Row mode), presses a cell button, ticks a check box, or edits a cell that was already current.</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            If CanFocus Then Focus()
            EndEdit(True)
            _editOnMouseUp = False
            Dim row As Integer = HitRow(e.Y)
            Dim col As Integer = HitCol(e.X)
            If row < _rows.Fixed OrElse col < 0 Then Return
            Dim wasCurrent As Boolean = row = _row AndAlso col = _col
            SetCursor(row, col)
            If IsButtonCell(row, col) AndAlso ButtonRect(CellRect(row, col)).Contains(e.Location) Then
                RaiseEvent CellButtonClick(Me, New RowColEventArgs(row, col))
            ElseIf IsCheckColumn(col) Then
                ToggleCheck(row, col)
            ElseIf wasCurrent Then
                _editOnMouseUp = True
            End If
        End Sub

        ''' <summary>The edit a click asks for starts once the button is up, so the click does not take the focus back from the editor.</summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If _editOnMouseUp Then
                _editOnMouseUp = False
                StartEdit(Nothing)
            End If
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            EndEdit(True)
            SetTopRow(_topRow - Math.Sign(e.Delta) * 3)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End, Keys.Enter
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Dim page As Integer = Math.Max(1, _vBar.LargeChange)
            Select Case e.KeyCode
                Case Keys.Up : MoveRow(-1)
                Case Keys.Down : MoveRow(1)
                Case Keys.PageUp : MoveRow(-page)
                Case Keys.PageDown : MoveRow(page)
                Case Keys.Home : MoveRow(-_scrollRows.Count)
                Case Keys.End : MoveRow(_scrollRows.Count)
                Case Keys.Left : MoveCol(-1)
                Case Keys.Right : MoveCol(1)
                Case Keys.F2, Keys.Enter, Keys.Space
                    If IsCheckColumn(_col) Then
                        ToggleCheck(_row, _col)
                    ElseIf e.KeyCode <> Keys.Space Then
                        StartEdit(Nothing)
                    End If
                Case Else : Return
            End Select
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> " "c AndAlso Not IsCheckColumn(_col) Then StartEdit(e.KeyChar.ToString())
        End Sub

        Private Sub MoveRow(ByVal delta As Integer)
            EnsureLayout()
            If _scrollRows.Count = 0 Then Return
            Dim pos As Integer = _scrollRows.IndexOf(_row)
            pos = If(pos < 0, 0, Math.Max(0, Math.Min(_scrollRows.Count - 1, pos + delta)))
            SetCursor(_scrollRows(pos), If(_col < 0 AndAlso _visCols.Count > 0, _visCols(0), _col))
        End Sub

        Private Sub MoveCol(ByVal delta As Integer)
            EnsureLayout()
            If _visCols.Count = 0 OrElse _row < 0 Then Return
            Dim pos As Integer = Math.Max(0, Math.Min(_visCols.Count - 1, _visCols.IndexOf(_col) + delta))
            SetCursor(_row, _visCols(pos))
        End Sub

        Private Sub ToggleCheck(ByVal row As Integer, ByVal col As Integer)
            If Not CanEdit(row, col) Then Return
            Dim before As New RowColEventArgs(row, col)
            RaiseEvent BeforeEdit(Me, before)
            If before.Cancel Then Return
            SetData(row, col, Not IsTrue(GetData(row, col)))
            RaiseEvent AfterEdit(Me, New RowColEventArgs(row, col))
        End Sub

        ''' <summary>Edits the current cell in a text box, or in a drop-down when ComboList (the grid's, else the column's) lists items.</summary>
        Private Sub StartEdit(ByVal typed As String)
            Dim row As Integer = _row
            Dim col As Integer = _col
            If Not CanEdit(row, col) OrElse _cols(col).ComboList = "..." OrElse IsCheckColumn(col) Then Return
            Dim before As New RowColEventArgs(row, col)
            RaiseEvent BeforeEdit(Me, before)
            If before.Cancel Then Return
            EnsureVisible(row)
            Dim list As String = If(String.IsNullOrEmpty(ComboList), _cols(col).ComboList, ComboList)
            Dim text As String = CellText(row, col)
            If Not String.IsNullOrEmpty(list) Then
                Dim items As New List(Of String)(list.Split("|"c))
                If items(items.Count - 1) = "" Then items.RemoveAt(items.Count - 1)
                Dim box As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
                box.Items.AddRange(items.ToArray())
                box.SelectedIndex = items.IndexOf(text)
                AddHandler box.SelectionChangeCommitted, AddressOf EditorCommitted
                _editor = box
            Else
                Dim tb As New TextBox() With {.Text = If(typed, text)}
                If typed Is Nothing Then tb.SelectAll() Else tb.SelectionStart = tb.TextLength
                AddHandler tb.KeyDown, AddressOf EditorKeyDown
                _editor = tb
            End If
            _editRow = row
            _editCol = col
            _editor.Font = Font
            _editor.Bounds = CellRect(row, col)
            AddHandler _editor.Leave, AddressOf EditorCommitted
            Controls.Add(_editor)
            _editor.BringToFront()
            _editor.Focus()
        End Sub

        Private Sub EditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
                e.Handled = True
                e.SuppressKeyPress = True
                Dim commit As Boolean = e.KeyCode = Keys.Enter
                BeginInvoke(New Action(Sub() If _editor Is sender Then EndEdit(commit)))
            End If
        End Sub

        Private Sub EditorCommitted(ByVal sender As Object, ByVal e As EventArgs)
            If IsHandleCreated Then BeginInvoke(New Action(Sub() If _editor Is sender Then EndEdit(True)))
        End Sub

        ''' <summary>Ends an edit in progress: commit stores the editor's text (a drop-down only when an item is chosen) and raises AfterEdit.</summary>
        Private Sub EndEdit(ByVal commit As Boolean)
            If _editor Is Nothing Then Return
            Dim editor As Control = _editor
            _editor = Nothing
            Dim box As ComboBox = TryCast(editor, ComboBox)
            If box IsNot Nothing AndAlso box.SelectedIndex < 0 Then commit = False
            Dim stillThere As Boolean = _editRow < _rows.Count AndAlso _editCol < _cols.Count
            If commit AndAlso stillThere Then SetData(_editRow, _editCol, editor.Text)
            Controls.Remove(editor)
            editor.Dispose()
            If commit AndAlso stillThere Then RaiseEvent AfterEdit(Me, New RowColEventArgs(_editRow, _editCol))
            If CanFocus Then Focus()
        End Sub

#End Region

#Region "ColumnInfo"

        Private Sub ApplyColumnInfo(ByVal text As String)
            _columnInfo = text
            text = If(text, "")
            Dim marker As Integer = text.IndexOf("Columns:", StringComparison.Ordinal)
            Dim head As String = If(marker < 0, text, text.Substring(0, marker))
            Dim body As String = If(marker < 0, "", text.Substring(marker + "Columns:".Length))
            Dim parts() As String = head.Split(","c)
            Dim count As Integer = 0
            Integer.TryParse(parts(0).Trim(), count)
            Dim fixedRows As Integer = 1
            For Each part As String In parts
                If part.Trim().StartsWith("FixedRows:", StringComparison.OrdinalIgnoreCase) Then fixedRows = CInt(part.Trim().Substring("FixedRows:".Length))
            Next
            EndEdit(False)
            _row = -1
            _col = -1
            _rowSel = -1
            _cols.Reset(count)
            _rows.Fixed = fixedRows
            Dim captions(count - 1) As String
            For Each entry As String In body.Split(New Char() {ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Dim open As Integer = entry.IndexOf("{"c)
                Dim index As Integer
                If open <= 0 OrElse Not Integer.TryParse(entry.Substring(0, open).Trim(), index) OrElse index < 0 OrElse index >= count Then Continue For
                Dim column As Column = _cols(index)
                For Each pair As KeyValuePair(Of String, String) In ParseProperties(entry.Substring(open))
                    Select Case pair.Key.ToLowerInvariant()
                        Case "name" : column.Name = pair.Value
                        Case "caption" : captions(index) = pair.Value
                        Case "width" : column.Width = CInt(pair.Value)
                        Case "visible" : column.Visible = Boolean.Parse(pair.Value)
                        Case "datatype" : column.DataType = Type.GetType(pair.Value, True)
                        Case "allowediting" : column.AllowEditing = Boolean.Parse(pair.Value)
                        Case "combolist" : column.ComboList = pair.Value
                        Case "imagealign" : column.ImageAlign = CType([Enum].Parse(GetType(ImageAlignEnum), pair.Value), ImageAlignEnum)
                    End Select
                Next
            Next
            For i As Integer = 0 To count - 1
                _cols(i).Caption = captions(i)
            Next
            LayoutChanged()
        End Sub

        ''' <summary>Reads "{Key:Value;Key:"quoted value";}" into its pairs (quotes removed).</summary>
        Friend Shared Function ParseProperties(ByVal block As String) As List(Of KeyValuePair(Of String, String))
            Dim result As New List(Of KeyValuePair(Of String, String))
            Dim body As String = block.Trim().TrimStart("{"c)
            If body.EndsWith("}") Then body = body.Substring(0, body.Length - 1)
            Dim i As Integer = 0
            While i < body.Length
                Dim colon As Integer = body.IndexOf(":"c, i)
                If colon < 0 Then Exit While
                Dim key As String = body.Substring(i, colon - i).Trim()
                Dim valueStart As Integer = colon + 1
                Dim value As String
                If valueStart < body.Length AndAlso body(valueStart) = """"c Then
                    Dim close As Integer = body.IndexOf(""""c, valueStart + 1)
                    If close < 0 Then close = body.Length
                    value = body.Substring(valueStart + 1, close - valueStart - 1)
                    Dim semi As Integer = If(close < body.Length, body.IndexOf(";"c, close), -1)
                    i = If(semi < 0, body.Length, semi + 1)
                Else
                    Dim semi As Integer = body.IndexOf(";"c, valueStart)
                    If semi < 0 Then semi = body.Length
                    value = body.Substring(valueStart, semi - valueStart).Trim()
                    i = semi + 1
                End If
                result.Add(New KeyValuePair(Of String, String)(key, value))
            End While
            Return result
        End Function

#End Region

    End Class

End Namespace
