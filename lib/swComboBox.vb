' Stands in for the maker's combo box (Melralin.Solutions.swWindowControls.swComboBox): a ComboBox that
' fills itself from the list that ZComboBoxId names in combo_box_definitions / combo_box_items.
Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

Namespace Melralin.Solutions.swWindowControls

    Public Class swComboBox
        Inherits ComboBox

        Public Property ZColumnName As String
        Public Property ZComboBoxId As Integer
        Public Property ZControlId As Integer
        Public Property ZDataType As String
        Public Property ZIsKey As Boolean
        Public Property ZTableName As String

        ''' <summary>An entry of a loaded list: its value (as text) and the text it shows.</summary>
        Private Class ListItem
            Public Value As String
            Public Text As String
            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        Private bLoaded As Boolean

        ''' <summary>
        ''' Fills the list named by ZComboBoxId: a positive id runs the SELECT in
        ''' combo_box_definitions.query_text (value first, display text second); 0 and negative ids
        ''' take the fixed rows of combo_box_items in sort_order. The first entry is then selected,
        ''' which raises SelectedIndexChanged.
        ''' </summary>
        Public Sub LoadComboBox()
            Dim reader As SqlDataReader
            If ZComboBoxId > 0 Then
                Dim sql As String = ""
                reader = swdbhelper.dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text,
                    "select query_text from combo_box_definitions where combo_box_id = @id", New SqlParameter("@id", ZComboBoxId))
                If reader.Read() Then sql = swglobals.sNullToEmpty(reader("query_text"))
                reader.Close()
                reader = swdbhelper.dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sql)
            Else
                reader = swdbhelper.dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text,
                    "select item_value, item_text from combo_box_items where combo_box_id = @id order by sort_order",
                    New SqlParameter("@id", ZComboBoxId))
            End If

            Items.Clear()
            Try
                While reader.Read()
                    Items.Add(New ListItem With {.Value = swglobals.sNullToEmpty(reader(0)), .Text = swglobals.sNullToEmpty(reader(1))})
                End While
            Finally
                reader.Close()
            End Try
            bLoaded = True
            If Items.Count > 0 Then SelectedIndex = 0
        End Sub

        ''' <summary>
        ''' For a loaded list, the value (text) of the selected entry, Nothing when none; setting it
        ''' selects the entry with that value, or none when no entry has it.
        ''' </summary>
        Public Shadows Property SelectedValue As Object
            Get
                If Not bLoaded Then Return MyBase.SelectedValue
                Dim item As ListItem = TryCast(SelectedItem, ListItem)
                If item Is Nothing Then Return Nothing
                Return item.Value
            End Get
            Set(ByVal value As Object)
                If Not bLoaded Then
                    MyBase.SelectedValue = value
                    Return
                End If
                SelectedIndex = Items.Cast(Of ListItem)().ToList().FindIndex(Function(item) item.Value = swglobals.sNullToEmpty(value))
            End Set
        End Property

    End Class

End Namespace
