' Stands in for the practice program's window controls (Melralin.Solutions.swWindowControls):
' the Windows Forms controls the Options and DataPortability designers place. The Z* members are
' the framework's data-binding settings; the designers only set them, so here they only hold them.

Namespace Melralin.Solutions.swWindowControls

    Public Class swButtonGeneric
        Inherits Button
        Public Property ZControlId As Short
    End Class

    Public Class swCheckBox
        Inherits CheckBox
        Public Property ZCheckedColor As Short
        Public Property ZColumnName As String
        Public Property ZControlId As Short
        Public Property ZDatabaseValue As String
        Public Property ZIsKey As Boolean
        Public Property ZSaveValue As String
        Public Property ZTableName As String
    End Class

    Public Class swRadioButton
        Inherits RadioButton
        Public Property ZCheckedColor As Short
        Public Property ZColumnName As String
        Public Property ZControlId As Short
        Public Property ZDatabaseValue As String
        Public Property ZIsKey As Boolean
        Public Property ZSaveValue As String
        Public Property ZTableName As String
        Public Property ZFamily As Integer
    End Class

    Public Class swComboBox
        Inherits ComboBox
        Public Property ZColumnName As String
        Public Property ZComboBoxId As Short
        Public Property ZControlId As Short
        Public Property ZDataType As String
        Public Property ZIsKey As Boolean
        Public Property ZTableName As String
    End Class

    Public Class swLabel
        Inherits Label
        Public Property ZControlId As Short
    End Class

End Namespace
