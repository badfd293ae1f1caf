''' <summary>A description column kept under its own name for its style: the Departamento of the row.</summary>
Public Class JaltaRioDataGridColuna_Departamento
    Inherits JaltaRioDataGridColuna_Descricao

End Class
