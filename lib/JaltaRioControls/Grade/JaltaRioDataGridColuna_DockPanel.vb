''' <summary>A template column laid out by its template's panel.</summary>
Public Class JaltaRioDataGridColuna_DockPanel
    Inherits JaltaRioDataGridColuna_Template

End Class
