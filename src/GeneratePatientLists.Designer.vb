Imports Melralin.Solutions.swWindowControls

Partial Class GeneratePatientLists
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    Friend WithEvents btnRemove As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cmbMedications As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwGroupBox1 As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents SwGroupBox2 As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents cmbTestName As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents tbGeneratePatientList As Melralin.Solutions.swWindowControls.swTabControl
    Friend WithEvents cmbAgeSearchType As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents cmbLanguage As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents rbAnd As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbOr As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents cmbLogicalValueExpression As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtAgeBegin As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtAgeEnd As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents txtResultValue As Melralin.Solutions.swWindowControls.swTextBox
    Friend WithEvents SwLabel13 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents dtpFromDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents dtpToDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwGroupBox3 As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents SwLabel16 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwGroupBox4 As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents pbAdd As Melralin.Solutions.swWindowControls.swButton
    Friend WithEvents pbRemove As Melralin.Solutions.swWindowControls.swButton
    Friend WithEvents rbHas As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbHasNot As Melralin.Solutions.swWindowControls.swRadioButton
    Friend WithEvents cbIncludeDate As Melralin.Solutions.swWindowControls.swCheckBox
    Friend WithEvents lblAnd As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents pbClearSearch As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents pbSearch As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents pbPrint As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader

End Class
