''' <summary>
''' The target type of a Detalhes_Sub_Tabela whose key is not written into a row of another type.
''' </summary>
Public Class Detalhe_Sub_Tabela_Padrao
End Class
