Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

Namespace Relatorios_Fidelidade.ViewModel

    ''' <summary>
    ''' The customer loyalty points report (Tela_Rel_Pontos_Cliente): the points entries made at the branch chosen in
    ''' the period, of the customer chosen (every customer when none), by customer and date. Imprimir searches them;
    ''' the screen prints on Pesquisar_Concluido. Loyalty is of the Corporate edition.
    ''' </summary>
    Public Class Relatorio_Pontos_ClienteViewModel
        Inherits RelatorioViewModel(Of Classe_Relatorio_Fidelidade_Pontos_Cliente)

        Public ReadOnly Property Detalhe_Filial As New Detalhe_Chave(Of Filiais)
        Public ReadOnly Property Detalhe_Cli_For As New Detalhe_Chave(Of Cli_For)

        Private _Data_Inicial As Date?
        Public Property Data_Inicial As Date?
            Get
                Return _Data_Inicial
            End Get
            Set(value As Date?)
                _Data_Inicial = value
                Envia_Propriedade_Alterada()
            End Set
        End Property

        Private _Data_Final As Date?
        Public Property Data_Final As Date?
            Get
                Return _Data_Final
            End Get
            Set(value As Date?)
                _Data_Final = value
                Envia_Propriedade_Alterada()
            End Set
        End Property

        ''' <summary>Each customer is printed on a page of his own.</summary>
        Public Property Quebrar_Pagina As Boolean

        ''' <summary>Searches the entries (Pesquisar); the screen prints them when the search ends.</summary>
        Public ReadOnly Property Imprimir As New Comando(Sub() Pesquisar())

        Protected Overrides Sub Validar()
            If Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Campo_Corporate("Fidelidade", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Detalhe_Filial.Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
            If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
            If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
            If Data_Final.Value < Data_Inicial.Value Then Throw New Campo_Incorreto("Data Final", "A data final é anterior à data inicial.")
        End Sub

        Protected Overrides Function Buscar() As IEnumerable(Of Classe_Relatorio_Fidelidade_Pontos_Cliente)
            Dim Filial = Detalhe_Filial.Ordem
            Dim Cliente = Detalhe_Cli_For.Ordem
            Dim Inicio = Data_Inicial.Value.Date
            Dim Fim = Data_Final.Value.Date.AddDays(1)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = (From L In Contexto.Set(Of Fidelidade_Pontos)()
                             Join C In Contexto.Set(Of Cli_For)() On L.Ordem_Cli_For Equals C.Ordem
                             Where L.Ordem_Filial = Filial AndAlso L.Data >= Inicio AndAlso L.Data < Fim AndAlso (Cliente = 0 OrElse L.Ordem_Cli_For = Cliente)
                             Order By C.Nome, C.Codigo, L.Data, L.Ordem
                             Select C.Codigo, C.Nome, L.Data, L.Descricao, L.Pontos).ToList()
                Return Lidos.Select(Function(L) New Classe_Relatorio_Fidelidade_Pontos_Cliente With {
                                        .Cliente = L.Codigo & " - " & L.Nome, .Data = L.Data, .Descricao = L.Descricao, .Pontos = L.Pontos}).ToList()
            End Using
        End Function

    End Class

End Namespace
