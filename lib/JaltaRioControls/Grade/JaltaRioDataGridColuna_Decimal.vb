''' <summary>A numeric column of decimal values.</summary>
Public Class JaltaRioDataGridColuna_Decimal
    Inherits JaltaRioDataGridColuna_Numerica

End Class
