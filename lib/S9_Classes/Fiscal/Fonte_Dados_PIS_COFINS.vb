''' <summary>A tax situation of the PIS/COFINS (PIS_COFINS_CST) with the way its tab shows it.</summary>
Public Class Fonte_Dados_PIS_COFINS
    Implements IFonte_Dados_Basica(Of Fonte_Dados_PIS_COFINS)

    Public Property CST As PIS_COFINS_CST
    Public Property Configuracao As Configuracoes_Tela_PIS_COFINS

    Public Sub New()
        Me.New(New PIS_COFINS_CST.CST_Nulo)
    End Sub

    Public Sub New(CST As PIS_COFINS_CST)
        Me.CST = CST
        Dim Normal = CST.Tributada OrElse CST.Outras
        Configuracao = New Configuracoes_Tela_PIS_COFINS With {.Codigo = CST.Codigo,
            .Configuracao_Normal = New Configuracao_PIS_COFINS With {.Exibir_PIS_COFINS = Normal, .Obrigar_PIS_COFINS = CST.Tributada},
            .Configuracao_Substituicao = New Configuracao_PIS_COFINS With {.Exibir_PIS_COFINS = CST.Por_Substituicao, .Obrigar_PIS_COFINS = CST.Por_Substituicao}}
    End Sub

    Public ReadOnly Property Codigo As String
        Get
            Return CST.Codigo
        End Get
    End Property

    Public ReadOnly Property Descricao As String
        Get
            Return If(CST.Codigo = "", "", CST.Codigo & " - " & CST.Nome)
        End Get
    End Property

    Public Function Itens() As IEnumerable(Of Fonte_Dados_PIS_COFINS) Implements IFonte_Dados_Basica(Of Fonte_Dados_PIS_COFINS).Itens
        Return PIS_COFINS_CST.Tabela().Select(Function(C) New Fonte_Dados_PIS_COFINS(C)).ToList()
    End Function

    Public Overrides Function ToString() As String
        Return Descricao
    End Function

End Class
