' Stands in for ComponentOne's C1FlexGrid cell styles (C1.Win.C1FlexGrid.CellStyle, CellStyleCollection):
' named styles read from a definition such as "Normal{WordWrap:True;}<TAB>Fixed{BackColor:Control;}"
' (the Designer's Styles strings and the forms' StyleInfo resources); the grid paints with BackColor,
' ForeColor and WordWrap.

Namespace C1.Win.C1FlexGrid

    Public Class CellStyle
        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public Property BackColor As Color
        Public Property ForeColor As Color
        ''' <summary>Text wraps at the cell's width (and AutoSizeRow(s) measures it wrapped).</summary>
        Public Property WordWrap As Boolean
    End Class

    Public Class CellStyleCollection
        Private ReadOnly _styles As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
            Me.New("")
        End Sub

        ''' <summary>definition: entries Name{Key:Value;...} separated by tabs or line breaks.</summary>
        Public Sub New(ByVal definition As String)
            Me.Definition = definition
            Add("Normal").BackColor = SystemColors.Window
            Item("Normal").ForeColor = SystemColors.WindowText
            Add("Fixed").BackColor = SystemColors.Control
            Item("Fixed").ForeColor = SystemColors.ControlText
            Add("Highlight").BackColor = SystemColors.Highlight
            Item("Highlight").ForeColor = SystemColors.HighlightText
            Add("EmptyArea").BackColor = SystemColors.AppWorkspace
            For Each entry As String In If(definition, "").Split(New Char() {ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Dim open As Integer = entry.IndexOf("{"c)
                If open <= 0 Then Continue For
                Dim style As CellStyle = Add(entry.Substring(0, open).Trim())
                For Each pair As KeyValuePair(Of String, String) In C1FlexGrid.ParseProperties(entry.Substring(open))
                    ' Any key other than BackColor, ForeColor and WordWrap is ignored in this
                    ' stub, unlike C1FlexGrid, which also applies style keys such as Font,
                    ' TextAlign and Border.
                    Select Case pair.Key.ToLowerInvariant()
                        Case "backcolor" : style.BackColor = ParseColor(pair.Value, style.BackColor)
                        Case "forecolor" : style.ForeColor = ParseColor(pair.Value, style.ForeColor)
                        Case "wordwrap" : style.WordWrap = String.Equals(pair.Value, "True", StringComparison.OrdinalIgnoreCase)
                    End Select
                Next
            Next
        End Sub

        Friend ReadOnly Property Definition As String

        Public ReadOnly Property Normal As CellStyle
            Get
                Return Item("Normal")
            End Get
        End Property

        Public ReadOnly Property EmptyArea As CellStyle
            Get
                Return Item("EmptyArea")
            End Get
        End Property

        Friend ReadOnly Property Fixed As CellStyle
            Get
                Return Item("Fixed")
            End Get
        End Property

        Friend ReadOnly Property Highlight As CellStyle
            Get
                Return Item("Highlight")
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                Dim style As CellStyle = Nothing
                If _styles.TryGetValue(name, style) Then Return style
                Throw New ArgumentException("The grid has no style named '" & name & "'.", "name")
            End Get
        End Property

        ''' <summary>Adds a style of that name (or returns the one already there).</summary>
        Public Function Add(ByVal name As String) As CellStyle
            Dim style As CellStyle = Nothing
            If Not _styles.TryGetValue(name, style) Then
                style = New CellStyle(name)
                _styles.Add(name, style)
            End If
            Return style
        End Function

        ''' <summary>
        ''' Only known color names are read here, so a value such as an RGB triple, which
        ''' C1FlexGrid's style strings also accept, keeps the fallback color.
        ''' </summary>
        Private Shared Function ParseColor(ByVal text As String, ByVal fallback As Color) As Color
            Dim c As Color = Color.FromName(text.Trim())
            If c.IsKnownColor Then Return c
            Return fallback
        End Function
    End Class

End Namespace
