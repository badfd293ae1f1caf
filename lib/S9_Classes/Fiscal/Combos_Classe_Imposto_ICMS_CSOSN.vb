''' <summary>The ICMS operation codes of taxpayers of the Simples Nacional (CSOSN).</summary>
Public Class Combos_Classe_Imposto_ICMS_CSOSN
    Implements IFonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CSOSN)

    Public Property Codigo As String
    Public Property Nome As String

    Public ReadOnly Property Descricao As String
        Get
            Return Codigo & " - " & Nome
        End Get
    End Property

    Public Function Itens() As IEnumerable(Of Combos_Classe_Imposto_ICMS_CSOSN) Implements IFonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CSOSN).Itens
        Dim Tabela = {{"101", "Tributada pelo Simples Nacional com permissão de crédito"},
                      {"102", "Tributada pelo Simples Nacional sem permissão de crédito"},
                      {"103", "Isenção do ICMS no Simples Nacional para faixa de receita bruta"},
                      {"201", "Tributada pelo Simples Nacional com permissão de crédito e com cobrança do ICMS por substituição tributária"},
                      {"202", "Tributada pelo Simples Nacional sem permissão de crédito e com cobrança do ICMS por substituição tributária"},
                      {"203", "Isenção do ICMS no Simples Nacional para faixa de receita bruta e com cobrança do ICMS por substituição tributária"},
                      {"300", "Imune"},
                      {"400", "Não tributada pelo Simples Nacional"},
                      {"500", "ICMS cobrado anteriormente por substituição tributária (substituído) ou por antecipação"},
                      {"900", "Outros"}}
        Return Enumerable.Range(0, Tabela.GetLength(0)).Select(Function(I) New Combos_Classe_Imposto_ICMS_CSOSN With {.Codigo = Tabela(I, 0), .Nome = Tabela(I, 1)}).ToList()
    End Function

    Public Overrides Function ToString() As String
        Return Descricao
    End Function

End Class
