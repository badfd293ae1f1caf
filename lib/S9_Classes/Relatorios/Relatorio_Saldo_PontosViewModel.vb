Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

Namespace Relatorios_Fidelidade.ViewModel

    ''' <summary>
    ''' The loyalty points balance report (Tela_Rel_Saldo_Pontos): each customer's points balance (the sum of his
    ''' points entries) at the branch chosen (none: every branch), active customers only unless Mostrar_Clientes_Inativos,
    ''' by name or by balance (Ordem). Imprimir searches them; the screen prints on Pesquisar_Concluido. Loyalty is of
    ''' the Corporate edition.
    ''' </summary>
    Public Class Relatorio_Saldo_PontosViewModel
        Inherits RelatorioViewModel(Of Classe_Relatorio_Fidelidade_Saldo)

        Public Const Por_Nome As String = "Nome"
        Public Const Por_Saldo As String = "Saldo"

        Public ReadOnly Property Detalhe_Filial As New Detalhe_Chave(Of Filiais)

        Public Property Mostrar_Clientes_Inativos As Boolean

        Public ReadOnly Property Lista_Ordem As String() = {Por_Nome, Por_Saldo}
        Public Property Ordem As String = Por_Nome

        ''' <summary>How many points make one real, for the credit the report shows: the loyalty settings' (read by Buscar).</summary>
        Public Property Pontos_Para_Um_Real As Decimal

        ''' <summary>Searches the balances (Pesquisar); the screen prints them when the search ends.</summary>
        Public ReadOnly Property Imprimir As New Comando(Sub() Pesquisar())

        Protected Overrides Sub Validar()
            If Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Campo_Corporate("Fidelidade", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End Sub

        Protected Overrides Function Buscar() As IEnumerable(Of Classe_Relatorio_Fidelidade_Saldo)
            Dim Configuracoes As New Classe_Configuracoes_Fidelidade
            Configuracoes.Pesquisar(NameOf(Configuracoes.Validade_Pontos) & "," & NameOf(Configuracoes.Pontos_Para_Um_Real))
            Pontos_Para_Um_Real = Configuracoes.Pontos_Para_Um_Real
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Montar_Linhas(Contexto.Set(Of Fidelidade_Pontos)().AsNoTracking(), Contexto.Set(Of Cli_For)().AsNoTracking(), Configuracoes.Validade_Pontos, Date.Today)
            End Using
        End Function

        ''' <summary>
        ''' The balance of each customer with points entries at the branch chosen, in the order chosen, on the day Data: the
        ''' points entry's rule (Classe_Financeiro_Pontos_Lancamento.Saldo), with the points' validity of the loyalty settings.
        ''' </summary>
        Public Function Montar_Linhas(Pontos As IQueryable(Of Fidelidade_Pontos), Clientes As IQueryable(Of Cli_For), Validade_Dias As Decimal, Data As Date) As List(Of Classe_Relatorio_Fidelidade_Saldo)
            Dim Filial = Detalhe_Filial.Ordem
            Dim Inativos = Mostrar_Clientes_Inativos
            Dim Lidos = (From L In Pontos
                         Join C In Clientes On L.Ordem_Cli_For Equals C.Ordem
                         Where (Filial = 0 OrElse L.Ordem_Filial = Filial) AndAlso (Inativos OrElse C.Status <> 0)
                         Select L, C.Ordem, C.Codigo, C.Nome).ToList().
                         GroupBy(Function(X) New With {Key X.Ordem, Key X.Codigo, Key X.Nome}).
                         Select(Function(G) New Classe_Relatorio_Fidelidade_Saldo With {.Codigo = G.Key.Codigo, .Nome = G.Key.Nome,
                                    .Quantidade_Disponivel = Classe_Financeiro_Pontos_Lancamento.Saldo(G.Select(Function(X) X.L), Validade_Dias, Data)}).ToList()
            If Ordem = Por_Saldo Then Return Lidos.OrderByDescending(Function(L) L.Quantidade_Disponivel).ThenBy(Function(L) L.Nome).ToList()
            Return Lidos.OrderBy(Function(L) L.Nome).ThenBy(Function(L) L.Codigo).ToList()
        End Function

    End Class

End Namespace
