Imports System.Threading.Tasks
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The commission summary per salesperson: the sales of the branch (required) in the period, read and commissioned by
''' the commissions by sale (Classe_Comissoes_Por_Venda_Relatorio, paid at once and in instalments, of every seller and
''' commissioned person), summed under each seller: the value of his sales and his commission, with the totals.
''' </summary>
Public Class Classe_Comissoes_Resumo_Vendedor_Relatorio
    Inherits BindableBase

    ''' <summary>The commissions by sale, whose search and rule the summary sums.</summary>
    Private ReadOnly Por_Venda As New Classe_Comissoes_Por_Venda_Relatorio With {.Vendas_Como = Classe_Comissoes_Por_Venda_Relatorio.Ambas}

    Public ReadOnly Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
        Get
            Return Por_Venda.Detalhe_Filial
        End Get
    End Property

    Public ReadOnly Property Detalhe_Data_Inicio As Detalhes_Lista_Estatica
        Get
            Return Por_Venda.Detalhe_Data_Inicio
        End Get
    End Property

    Public ReadOnly Property Detalhe_Data_Fim As Detalhes_Lista_Estatica
        Get
            Return Por_Venda.Detalhe_Data_Fim
        End Get
    End Property

    ''' <summary>The salespeople of the last search.</summary>
    Public Property Linhas As New List(Of Linha_Comissao_Resumo_Vendedor)

    ''' <summary>One line per seller (by name) of the lines of the commissions by sale: his sales' value (products and services) and his commission.</summary>
    Public Shared Function Resumir(Linhas_Venda As IEnumerable(Of Linha_Comissao_Venda)) As List(Of Linha_Comissao_Resumo_Vendedor)
        Return Linhas_Venda.GroupBy(Function(L) L.Vendedor).OrderBy(Function(G) G.Key).
            Select(Function(G) New Linha_Comissao_Resumo_Vendedor With {.Vendedor = G.Key,
                                                                          .Vendas = G.Sum(Function(L) L.Produtos + L.Servicos),
                                                                          .Comissao = G.Sum(Function(L) L.Comissao)}).ToList()
    End Function

    ''' <summary>Checks the branch and the period (the commissions by sale's checks), reads the sales, sums them per seller and prints them.</summary>
    Public Async Function Pesquisar() As Task
        Await Task.Run(Sub() Por_Venda.Pesquisar())
        Linhas = Resumir(Por_Venda.Linhas)

        Dim Layout As New Modelo_Relatorio("Comissões - Resumo por Vendedor")
        Layout.Coluna("Vendedor", "Vendedor").Coluna("Vendas", "Vendas", "N2", True).Coluna("Comissao", "Comissão", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Período", Convert.ToString(Detalhe_Data_Inicio.Valor_Salvar) & " a " & Convert.ToString(Detalhe_Data_Fim.Valor_Salvar))
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Function

End Class
