''' <summary>A numeric column shown as text, with or without the thousands separator.</summary>
Public Class JaltaRioDataGridColuna_TextoNumerico
    Inherits JaltaRioDataGridColuna_Numerica

End Class
