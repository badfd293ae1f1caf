''' <summary>
''' Code-behind for the selections panel; it adds no logic of its own.
''' </summary>
Public Class UC_Rel_Compras_Fornecedor_Selecoes

End Class
