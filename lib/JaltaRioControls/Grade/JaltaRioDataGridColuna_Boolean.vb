''' <summary>A column of a yes/no value of the row, shown as a check box.</summary>
Public Class JaltaRioDataGridColuna_Boolean
    Inherits JaltaRioDataGridColuna_CheckBox

End Class
