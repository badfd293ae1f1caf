''' <summary>The ICMS tax situation codes (CST, table B) of taxpayers outside the Simples Nacional.</summary>
Public Class Combos_Classe_Imposto_ICMS_CST
    Implements IFonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CST)

    Public Property Codigo As String
    Public Property Nome As String

    Public ReadOnly Property Descricao As String
        Get
            Return Codigo & " - " & Nome
        End Get
    End Property

    Public Function Itens() As IEnumerable(Of Combos_Classe_Imposto_ICMS_CST) Implements IFonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CST).Itens
        Dim Tabela = {{"00", "Tributada integralmente"},
                      {"10", "Tributada e com cobrança do ICMS por substituição tributária"},
                      {"20", "Com redução de base de cálculo"},
                      {"30", "Isenta ou não tributada e com cobrança do ICMS por substituição tributária"},
                      {"40", "Isenta"},
                      {"41", "Não tributada"},
                      {"50", "Suspensão"},
                      {"51", "Diferimento"},
                      {"60", "ICMS cobrado anteriormente por substituição tributária"},
                      {"70", "Com redução de base de cálculo e cobrança do ICMS por substituição tributária"},
                      {"90", "Outras"}}
        Return Enumerable.Range(0, Tabela.GetLength(0)).Select(Function(I) New Combos_Classe_Imposto_ICMS_CST With {.Codigo = Tabela(I, 0), .Nome = Tabela(I, 1)}).ToList()
    End Function

    Public Overrides Function ToString() As String
        Return Descricao
    End Function

End Class
