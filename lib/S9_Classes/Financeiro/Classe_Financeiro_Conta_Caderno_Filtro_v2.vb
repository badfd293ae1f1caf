Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the search of tab account entries (panel Tela_Conta_Caderno_Lancamento_Buscas, over
''' Classe_Financeiro_Conta_Caderno_v2): branch, customer and seller, and the order of the dates.
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_Filtro_v2
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    ''' <summary>The price table of the close of the accounts.</summary>
    Public ReadOnly Property Detalhe_Tabela_Preco As New Detalhes_Sub_Tabela(Of Tabelas_Preco)(Ambiente.Banco_Dados.Conexao_Shop9, "Ordem", "Nome", "Ordem")

    ''' <summary>The latest entries first (otherwise the oldest first).</summary>
    Public Property Ordenar_Data_Decrescente As Boolean

    ''' <summary>Clears every filter.</summary>
    Public Sub Limpar_Propriedades()
        For Each Detalhe As Detalhes_Sub_Tabela In {Detalhe_Filial, Detalhe_Cli_For, Detalhe_Vendedor, Detalhe_Tabela_Preco}
            Detalhe.Valor_Salvar = Nothing
            Detalhe.Valor_Chave = Nothing
            Detalhe.Valor_Detalhe = Nothing
        Next
        Ordenar_Data_Decrescente = False
    End Sub

    ''' <summary>The entries of the branch, customer and seller chosen (any when none), in the order of their dates.</summary>
    Public Function Filtrar(Lancamentos As IQueryable(Of View_Financeiro_Contas_Busca_Conta_Caderno)) As IQueryable(Of View_Financeiro_Contas_Busca_Conta_Caderno)
        Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
        Dim Cliente = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cli_For)
        Dim Vendedor = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Vendedor)
        Dim Filtrados = Lancamentos.Where(Function(L) (Filial = 0 OrElse L.Ordem_Filial = Filial) AndAlso
                                                      (Cliente = 0 OrElse L.Ordem_Cli_For = Cliente) AndAlso
                                                      (Vendedor = 0 OrElse L.Ordem_Vendedor1 = Vendedor OrElse L.Ordem_Vendedor2 = Vendedor))
        If Ordenar_Data_Decrescente Then Return Filtrados.OrderByDescending(Function(L) L.Data_Emissao).ThenByDescending(Function(L) L.Ordem)
        Return Filtrados.OrderBy(Function(L) L.Data_Emissao).ThenBy(Function(L) L.Ordem)
    End Function

End Class
