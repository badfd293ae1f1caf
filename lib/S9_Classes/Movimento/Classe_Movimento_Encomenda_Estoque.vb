Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The stock check of the customer orders: the branch (the current one at first), the supplier and the customer whose
''' orders are checked (Validar_Estoque_Encomendas).
''' </summary>
Public Class Classe_Movimento_Encomenda_Estoque
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public Sub New()
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Detalhe_Filial.Valor_Salvar = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

    ''' <summary>
    ''' The pending orders of the branch (required), of the supplier and customer when chosen, each take the stock on
    ''' hand they can have (Classe_Movimento_Encomendas.Distribuir_Estoque: the orders of a product in date order) and
    ''' are written. With no pending order, Campo_Incorreto on "Encomenda".
    ''' </summary>
    Public Async Function Validar_Estoque_Encomendas() As Task
        Dim Filial = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Filial)
        If Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        Dim Fornecedor = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Fornecedor)
        Dim Cli_For = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Cli_For)
        Dim Pendente = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Encomenda.Pendente))
        Await Task.Run(
            Sub()
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Encomendas = Contexto.Set(Of Encomendas)().Where(Function(E) E.Ordem_Filial = Filial AndAlso E.Situacao = Pendente AndAlso
                        (Fornecedor = 0 OrElse E.Ordem_Fornecedor = Fornecedor) AndAlso (Cli_For = 0 OrElse E.Ordem_Cli_For = Cli_For)).ToList()
                    If Encomendas.Count = 0 Then Throw New Campo_Incorreto("Encomenda", "Nenhuma encomenda pendente foi encontrada.")
                    Classe_Movimento_Encomendas.Distribuir_Estoque(Encomendas, AddressOf Classe_Movimento_Encomendas.Estoque_Disponivel)
                    Contexto.SaveChanges()
                End Using
            End Sub)
    End Function

End Class
