''' <summary>Panel of a header whose elements wrap to a new line when the header is too narrow.</summary>
Public Class JaltaRioCabecalho_Painel_Resposivo
    Inherits WrapPanel

End Class
