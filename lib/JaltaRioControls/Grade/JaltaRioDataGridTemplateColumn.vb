''' <summary>A template column of the grids.</summary>
Public Class JaltaRioDataGridTemplateColumn
    Inherits DataGridTemplateColumn

End Class
