' Stands in for ComponentOne's C1FlexGrid rows and columns (C1.Win.C1FlexGrid.Row, RowCollection, Column,
' ColumnCollection, CellRange, RowColEventArgs): the grid's cells live in its rows; the first Rows.Fixed
' rows are the header, and a column's caption is its cell in row 0.

Namespace C1.Win.C1FlexGrid

    Public Class Row
        Private ReadOnly _grid As C1FlexGrid
        Private _visible As Boolean = True
        Private _allowMerging As Boolean
        Private _style As CellStyle
        Friend IndexValue As Integer
        Friend ReadOnly Values As New List(Of Object)
        Friend Images As Dictionary(Of Integer, Image)
        ''' <summary>Height in pixels; -1 takes Rows.DefaultSize.</summary>
        Friend Height As Integer = -1

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return IndexValue
            End Get
        End Property

        Default Public Property Item(ByVal col As Integer) As Object
            Get
                Return _grid.GetData(IndexValue, col)
            End Get
            Set(ByVal value As Object)
                _grid.SetData(IndexValue, col, value)
            End Set
        End Property

        Default Public Property Item(ByVal colName As String) As Object
            Get
                Return _grid.GetData(IndexValue, _grid.Cols.IndexOfName(colName))
            End Get
            Set(ByVal value As Object)
                _grid.SetData(IndexValue, _grid.Cols.IndexOfName(colName), value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                _grid.LayoutChanged()
            End Set
        End Property

        Public Property AllowMerging As Boolean
            Get
                Return _allowMerging
            End Get
            Set(ByVal value As Boolean)
                _allowMerging = value
                _grid.Invalidate()
            End Set
        End Property

        Public Property Style As CellStyle
            Get
                Return _style
            End Get
            Set(ByVal value As CellStyle)
                _style = value
                _grid.Invalidate()
            End Set
        End Property
    End Class

    Public Class RowCollection
        Implements IEnumerable

        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _rows As New List(Of Row)
        Private _fixed As Integer = 1
        Private _defaultSize As Integer = -1

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
            _rows.Add(New Row(grid))
        End Sub

        ''' <summary>Setting it adds blank rows at the end or removes rows from the end (header rows too).</summary>
        Public Property Count As Integer
            Get
                Return _rows.Count
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException("Count")
                If value < _rows.Count Then
                    _rows.RemoveRange(value, _rows.Count - value)
                Else
                    While _rows.Count < value
                        _rows.Add(New Row(_grid))
                    End While
                End If
                Renumber(0)
            End Set
        End Property

        ''' <summary>The number of header rows at the top (from ColumnInfo, 1 unless it says otherwise).</summary>
        Friend Property Fixed As Integer
            Get
                Return _fixed
            End Get
            Set(ByVal value As Integer)
                _fixed = value
                If Count < value Then Count = value
                _grid.LayoutChanged()
            End Set
        End Property

        ''' <summary>Row height in pixels for rows not sized by AutoSizeRow(s); -1 follows the font.</summary>
        Public Property DefaultSize As Integer
            Get
                If _defaultSize > 0 Then Return _defaultSize
                Return _grid.Font.Height + 6
            End Get
            Set(ByVal value As Integer)
                _defaultSize = value
                _grid.LayoutChanged()
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                If index < 0 OrElse index >= _rows.Count Then Throw New ArgumentOutOfRangeException("index", "Row index " & index & " is out of range.")
                Return _rows(index)
            End Get
        End Property

        ''' <summary>Adds an empty row at the end.</summary>
        Public Function Add() As Row
            Return Insert(_rows.Count)
        End Function

        ''' <summary>Inserts an empty row at index; the rows from there on move down one.</summary>
        Public Function Insert(ByVal index As Integer) As Row
            If index < 0 OrElse index > _rows.Count Then Throw New ArgumentOutOfRangeException("index")
            Dim r As New Row(_grid)
            _rows.Insert(index, r)
            Renumber(index)
            Return r
        End Function

        Public Sub Remove(ByVal index As Integer)
            RemoveRange(index, 1)
        End Sub

        Public Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
            If count <= 0 Then Return
            If index < 0 OrElse index + count > _rows.Count Then Throw New ArgumentOutOfRangeException("index")
            _rows.RemoveRange(index, count)
            Renumber(index)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _rows.GetEnumerator()
        End Function

        Private Sub Renumber(ByVal from As Integer)
            For i As Integer = from To _rows.Count - 1
                _rows(i).IndexValue = i
            Next
            _grid.RowsChanged()
        End Sub
    End Class

    Public Class Column
        Private ReadOnly _grid As C1FlexGrid
        Private _caption As String
        Private _width As Integer = -1
        Private _visible As Boolean = True
        Friend IndexValue As Integer

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return IndexValue
            End Get
        End Property

        Public Property Name As String

        ''' <summary>The column's text in the header row (row 0); kept aside while the grid has no header row.</summary>
        Public Property Caption As String
            Get
                If _grid.Rows.Fixed > 0 AndAlso _grid.Rows.Count > 0 Then Return CStr(_grid.GetData(0, IndexValue))
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = value
                If _grid.Rows.Fixed > 0 AndAlso _grid.Rows.Count > 0 Then _grid.SetData(0, IndexValue, value)
            End Set
        End Property

        ''' <summary>Width in pixels; -1 is the default width.</summary>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(ByVal value As Integer)
                _width = value
                _grid.LayoutChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                _grid.LayoutChanged()
            End Set
        End Property

        ''' <summary>Values put in the column's data cells are converted to this type; Boolean shows check boxes.</summary>
        Public Property DataType As Type

        Public Property AllowEditing As Boolean = True

        ''' <summary>"a|b|c" edits through a drop-down of those items; "..." shows a cell button instead.</summary>
        Public Property ComboList As String

        Public Property ImageAlign As ImageAlignEnum

        Public Property UserData As Object

        ''' <summary>value converted to DataType; Nothing and DBNull stay as they are, and a value that does not convert leaves the cell empty.</summary>
        Friend Function ConvertValue(ByVal value As Object) As Object
            If DataType Is Nothing OrElse value Is Nothing OrElse TypeOf value Is DBNull OrElse DataType.IsInstanceOfType(value) Then Return value
            Try
                Return Convert.ChangeType(value, DataType, Globalization.CultureInfo.CurrentCulture)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return Nothing
            End Try
        End Function
    End Class

    Public Class ColumnCollection
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _cols As New List(Of Column)

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _cols.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                If index < 0 OrElse index >= _cols.Count Then Throw New ArgumentOutOfRangeException("index", "Column index " & index & " is out of range.")
                Return _cols(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Column
            Get
                Return _cols(IndexOfName(name))
            End Get
        End Property

        ''' <summary>Index of the column with that name (case ignored); an unknown name is an error.</summary>
        Friend Function IndexOfName(ByVal name As String) As Integer
            For i As Integer = 0 To _cols.Count - 1
                If String.Equals(_cols(i).Name, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New ArgumentException("The grid has no column named '" & name & "'.", "name")
        End Function

        ''' <summary>Replaces the columns with count new default ones.</summary>
        Friend Sub Reset(ByVal count As Integer)
            _cols.Clear()
            For i As Integer = 0 To count - 1
                _cols.Add(New Column(_grid) With {.IndexValue = i})
            Next
            _grid.LayoutChanged()
        End Sub
    End Class

    ''' <summary>A block of cells; setting Data puts the value in each of them.</summary>
    Public Class CellRange
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _r1, _c1, _r2, _c2 As Integer

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            _grid = grid
            _r1 = Math.Min(r1, r2) : _r2 = Math.Max(r1, r2)
            _c1 = Math.Min(c1, c2) : _c2 = Math.Max(c1, c2)
        End Sub

        Public Property Data As Object
            Get
                Return _grid.GetData(_r1, _c1)
            End Get
            Set(ByVal value As Object)
                For r As Integer = _r1 To _r2
                    For c As Integer = _c1 To _c2
                        _grid.SetData(r, c, value)
                    Next
                Next
            End Set
        End Property
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        ''' <summary>Set by a BeforeEdit handler to stop the edit.</summary>
        Public Property Cancel As Boolean
    End Class

End Namespace
