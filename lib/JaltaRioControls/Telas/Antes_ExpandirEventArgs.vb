''' <summary>Raised by JaltaRioExpander before it opens: Cancelar keeps it closed.</summary>
Public Class Antes_ExpandirEventArgs
    Inherits EventArgs

    Public Property Cancelar As Boolean = False

End Class
