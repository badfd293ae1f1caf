''' <summary>A description column kept under its own name for its style: the Referencia of the row.</summary>
Public Class JaltaRioDataGridColuna_Referencia
    Inherits JaltaRioDataGridColuna_Descricao

End Class
