Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

' Stands in for the maker's combo box (Melralin.Solutions.swWindowControls.swComboBox): a ComboBox that
' fills itself from the list that ZComboBoxId names in combo_box_definitions / combo_box_items.
Namespace Melralin.Solutions.swWindowControls

    Public Class swComboBox
        Inherits ComboBox

        Public Property ZColumnName As String
        Public Property ZComboBoxId As Integer
        Public Property ZControlId As Integer
        Public Property ZDataType As String
        Public Property ZIsKey As Boolean
        Public Property ZTableName As String

        ''' <summary>
        ''' Fills the list named by ZComboBoxId: a positive id runs the SELECT in
        ''' combo_box_definitions.query_text (value first, display text second); 0 and negative ids
        ''' take the fixed rows of combo_box_items in sort_order. Values are text, shown text is Text.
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

            Dim list As New DataTable()
            list.Columns.Add("value", GetType(String))
            list.Columns.Add("text", GetType(String))
            Try
                While reader.Read()
                    list.Rows.Add(swglobals.sNullToEmpty(reader(0)), swglobals.sNullToEmpty(reader(1)))
                End While
            Finally
                reader.Close()
            End Try

            DataSource = Nothing
            Items.Clear()
            DisplayMember = "text"
            ValueMember = "value"
            DataSource = list
        End Sub

    End Class

End Namespace
