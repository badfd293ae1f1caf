''' <summary>A column of a description (a name, a package, a user): text read from the row.</summary>
Public Class JaltaRioDataGridColuna_Descricao
    Inherits JaltaRioDataGridColuna_Texto

End Class
