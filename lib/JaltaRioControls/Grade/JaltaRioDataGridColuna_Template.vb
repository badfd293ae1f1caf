''' <summary>A column whose cell is drawn by a template given the whole row; the template may change with the sort.</summary>
Public Class JaltaRioDataGridColuna_Template
    Inherits JaltaRioDataGridColumn

End Class
