Imports S9_Ambiente.Enumerador

''' <summary>
''' The tax situations of the ICMS, the CST of the normal regime (00 to 90) and the CSOSN of the Simples Nacional
''' (101 to 900), each with the way the ICMS tab shows it: which of the normal tax and the tax by substitution are
''' calculated (and must be), the reduced base (20, 70, 90), the deferral (51), the credit of the Simples Nacional
''' (101, 201, 900), the exempt base of the situations without tax, and the tax relief of the normal regime.
''' </summary>
Public Class Fonte_Dados_ICMS
    Implements IFonte_Dados_Basica(Of Fonte_Dados_ICMS)

    Public Property Codigo As String = ""
    Public Property Nome As String = ""
    Public Property Configuracao As New Configuracoes_Tela_ICMS

    Public ReadOnly Property Descricao As String
        Get
            Return Codigo & " - " & Nome
        End Get
    End Property

    Public ReadOnly Property Simples_Nacional As Boolean
        Get
            Return Codigo.Length = 3
        End Get
    End Property

    Public Function Itens() As IEnumerable(Of Fonte_Dados_ICMS) Implements IFonte_Dados_Basica(Of Fonte_Dados_ICMS).Itens
        Dim Tabela = {{"00", "00", "Tributada integralmente"},
                      {"10", "10", "Tributada e com cobrança do ICMS por substituição tributária"},
                      {"20", "20", "Com redução de base de cálculo"},
                      {"30", "30", "Isenta ou não tributada e com cobrança do ICMS por substituição tributária"},
                      {"40", "40", "Isenta"}, {"41", "41", "Não tributada"}, {"50", "50", "Suspensão"}, {"51", "51", "Diferimento"},
                      {"60", "60", "ICMS cobrado anteriormente por substituição tributária"},
                      {"70", "70", "Com redução de base de cálculo e cobrança do ICMS por substituição tributária"},
                      {"90", "90", "Outras"},
                      {"101", "00", "Tributada pelo Simples Nacional com permissão de crédito"},
                      {"102", "40", "Tributada pelo Simples Nacional sem permissão de crédito"},
                      {"103", "40", "Isenção do ICMS no Simples Nacional para faixa de receita bruta"},
                      {"201", "10", "Tributada pelo Simples Nacional com permissão de crédito e com cobrança do ICMS por substituição tributária"},
                      {"202", "30", "Tributada pelo Simples Nacional sem permissão de crédito e com cobrança do ICMS por substituição tributária"},
                      {"203", "30", "Isenção do ICMS no Simples Nacional para faixa de receita bruta e com cobrança do ICMS por substituição tributária"},
                      {"300", "41", "Imune"}, {"400", "41", "Não tributada pelo Simples Nacional"},
                      {"500", "60", "ICMS cobrado anteriormente por substituição tributária (substituído) ou por antecipação"},
                      {"900", "90", "Outros"}}
        Return Enumerable.Range(0, Tabela.GetLength(0)).Select(Function(I) Item(Tabela(I, 0), Tabela(I, 1), Tabela(I, 2))).ToList()
    End Function

    ''' <summary>The situation Codigo (standing for the normal regime's CST) with the way the tab shows it.</summary>
    Public Shared Function Item(Codigo As String, CST As String, Nome As String) As Fonte_Dados_ICMS
        Dim Outras = {"90", "900"}.Contains(Codigo)
        Dim Normal = {"00", "10", "20", "51", "70", "101", "201"}.Contains(Codigo) OrElse Outras
        Dim Substituicao = {"10", "30", "70", "201", "202", "203"}.Contains(Codigo) OrElse Outras
        Dim Simples = Codigo.Length = 3
        Dim Configuracao As New Configuracoes_Tela_ICMS With {.Codigo = Codigo, .CST = CST}
        With Configuracao.Configuracao_Normal
            .Titulo_ICMS = If({"101", "201", "900"}.Contains(Codigo), "Normal (Crédito do Simples Nacional)", "Normal")
            .Exibe_ICMS = Normal
            .Obrigar_ICMS = Normal AndAlso Not Outras
            If Not Normal AndAlso CST <> "60" Then .Obrigar_Base_Calculo_Normal = Modalidade_ICMS_Normal.Isento
            .Exibir_Base_Calculo_Reduzida = {"20", "70", "90"}.Contains(Codigo)
            .Exibir_ICMS_Diferido = Codigo = "51" OrElse Codigo = "90"
            .Obrigar_ICMS_Diferido = Codigo = "51"
            .Exibir_Omitir_Opcionais_51 = Codigo = "51"
            .Exibir_Modalidade_Base_Calculo_Isento = Outras
            .Exibir_ICMS_Simples = {"101", "201", "900"}.Contains(Codigo)
            .Esconder_Desoneracao = Simples OrElse Not {"20", "30", "40", "41", "50", "70", "90"}.Contains(Codigo)
        End With
        With Configuracao.Configuracao_Substituicao
            .Titulo_ICMS = "Substituição Tributária"
            .Exibe_ICMS = Substituicao
            .Obrigar_ICMS = Substituicao AndAlso Not Outras
            If Not Substituicao Then .Obrigar_Base_Calculo_Subst = Modalidade_ICMS_Subst.Isento
        End With
        Return New Fonte_Dados_ICMS With {.Codigo = Codigo, .Nome = Nome, .Configuracao = Configuracao}
    End Function

    Public Overrides Function ToString() As String
        Return Descricao
    End Function

End Class
