' Stands in for the maker's window controls library (Melralin.Solutions.swWindowControls): each control
' is the Windows Forms control it names; its Z-properties are the plain settings the screens' Designer
' code gives them.
Namespace Melralin.Solutions.swWindowControls

    Public Class swLabel
        Inherits Label
        Public Property ZControlId As Integer
    End Class

    Public Class swButton
        Inherits Button
        Public Property ZControlId As Integer
    End Class

    ''' <summary>The screens' command button: 64 by 64, stacked on the form's left panel.</summary>
    Public Class swButtonGeneric
        Inherits Button
        Public Property ZControlId As Integer

        Public Sub New()
            Size = New Size(64, 64)
        End Sub
    End Class

    Public Class swCheckBox
        Inherits CheckBox
        Public Property ZCheckedColor As Integer
        Public Property ZColumnName As String
        Public Property ZControlId As Integer
        Public Property ZDatabaseValue As String
        Public Property ZIsKey As Boolean
        Public Property ZSaveValue As String
        Public Property ZTableName As String
    End Class

    Public Class swRadioButton
        Inherits RadioButton
        Public Property ZCheckedColor As Integer
        Public Property ZColumnName As String
        Public Property ZControlId As Integer
        Public Property ZDatabaseValue As String
        Public Property ZFamily As Integer
        Public Property ZIsKey As Boolean
        Public Property ZSaveValue As String
        Public Property ZTableName As String
    End Class

    Public Class swGroupBox
        Inherits GroupBox
    End Class

    Public Class swPanel
        Inherits Panel
        Public Property ZColumnName As String
        Public Property ZPanelType As Integer
    End Class

    Public Class swTabControl
        Inherits TabControl

        ''' <summary>Draws the tab's caption when a screen sets DrawMode to OwnerDrawFixed.</summary>
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            MyBase.OnDrawItem(e)
            TextRenderer.DrawText(e.Graphics, TabPages(e.Index).Text, Font, e.Bounds, ForeColor)
        End Sub
    End Class

    Public Class swTextBox
        Inherits TextBox

        Public Enum RegularExpressionModes
            None
            Any_Char_Leading_Char_Ending_A_To_Z
        End Enum

        Public Enum ValidationModes
            None
            Key_Press_Validation
            Letters
        End Enum

        Public Property EnableSpellChecking As Boolean
        Public Property Z_Val_FieldReference As String
        Public Property Z_Val_MaskEdit As String
        Public Property Z_Val_RegExPattern As RegularExpressionModes
        Public Property Z_Val_Required As Boolean
        Public Property Z_Val_ShowErrorIcon As Boolean
        Public Property Z_Val_ValidationMode As ValidationModes
        Public Property Z_Val_ValidText As String
        Public Property ZColumnName As String
        Public Property ZControlId As Integer
        Public Property ZDataType As String
        Public Property ZIsKey As Boolean
        Public Property ZNotesMiscKey As Boolean
        Public Property ZScreenPartId As Integer
        Public Property ZTableName As String
    End Class

    Public Class swListView
        Inherits ListView
        Public Property ZAllowDelete As Boolean

        ''' <summary>Adds a row (an item with its sub-items) to the list.</summary>
        Public Sub AddRow(ByVal row As ListViewItem)
            Items.Add(row)
        End Sub
    End Class

    Public Class swDateTimePicker
        Inherits DateTimePicker
        Public bInitializing As Boolean
        Public bStayFalse As Boolean
        Public bSkipValueChangedFormating As Boolean
        Public Property OriginalFormat As DateTimePickerFormat
        Public Property ZColumnName As String
        Public Property ZControlId As Integer
        Public Property ZIsKey As Boolean
        Public Property ZTableName As String

        ''' <summary>As on Windows, a Custom format with no CustomFormat shows the short date pattern (Mono shows nothing).</summary>
        Protected Overrides Sub OnFormatChanged(ByVal e As EventArgs)
            If Format = DateTimePickerFormat.Custom AndAlso String.IsNullOrEmpty(CustomFormat) Then
                CustomFormat = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
            End If
            MyBase.OnFormatChanged(e)
        End Sub
    End Class

    ''' <summary>A browse button: asks for a file and puts its full path into MyFieldToUpdate.</summary>
    Public Class swFileOpen
        Inherits Button

        ''' <summary>Offer every file, not only the dialog's default list.</summary>
        Public Property AllFiles As Boolean
        Public Property MyFieldToUpdate As TextBox
        Public Property ZFolderOnly As Boolean

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Using dialog As New OpenFileDialog()
                If AllFiles Then dialog.Filter = "All files (*.*)|*.*"
                If dialog.ShowDialog(FindForm()) = DialogResult.OK AndAlso MyFieldToUpdate IsNot Nothing Then
                    MyFieldToUpdate.Text = dialog.FileName
                End If
            End Using
        End Sub
    End Class

End Namespace
