''' <summary>A description column kept under its own name for its style: the Seccao of the row.</summary>
Public Class JaltaRioDataGridColuna_Seccao
    Inherits JaltaRioDataGridColuna_Descricao

End Class
