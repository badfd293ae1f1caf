''' <summary>The yes/no column under its older name.</summary>
Public Class JaltaRioDataGridColuna_Booleana
    Inherits JaltaRioDataGridColuna_Boolean

End Class
