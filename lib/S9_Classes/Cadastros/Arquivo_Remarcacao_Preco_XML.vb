''' <summary>The head of a price re-marking's XML file: when it was written and the price list whose prices it holds.</summary>
Public Class Arquivo_Remarcacao_Preco_XML

    Public Property Data As Date
    Public Property Ordem_Tabela_Preco As Integer
    Public Property Tabela_Descricao As String

End Class
