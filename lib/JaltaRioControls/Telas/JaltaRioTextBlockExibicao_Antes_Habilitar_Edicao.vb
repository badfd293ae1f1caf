''' <summary>Raised before a display text block switches to editing: Cancelar keeps it read-only.</summary>
Public Class JaltaRioTextBlockExibicao_Antes_Habilitar_Edicao
    Inherits EventArgs

    Public Property Cancelar As Boolean = False

End Class
