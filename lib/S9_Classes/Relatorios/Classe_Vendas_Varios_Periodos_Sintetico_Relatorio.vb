Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Permissao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Synthetic report of the sales over several periods (a Corporate report): for each period added to Lista_Datas
''' (up to six, as the screen allows), the sales made in it (exit movements not deleted) of the branch, customer and
''' seller 1 chosen (all when none), with their number and value, one line per period in the order added.
''' Pesquisar_Vendas reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Vendas_Varios_Periodos_Sintetico_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor1 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")

    ''' <summary>The periods of the report, in the order added.</summary>
    Public ReadOnly Property Lista_Datas As New ObservableCollection(Of Classe_Vendas_Por_Periodo_Relatorio_Datas)

    ''' <summary>The periods totalled by the last search.</summary>
    Public Property Lista As New List(Of Linha_Venda_Periodo)

    Public Sub Adicionar_Datas(Data As Classe_Vendas_Por_Periodo_Relatorio_Datas)
        Lista_Datas.Add(Data)
    End Sub

    Public Sub Remove_Data(Data As Classe_Vendas_Por_Periodo_Relatorio_Datas)
        Lista_Datas.Remove(Data)
    End Sub

    ''' <summary>Corporate only; a branch typed that names no branch is refused, and at least one period is required.</summary>
    Private Sub Validar()
        If Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Relatorio_Exclusivo_Corporate()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Detalhe_Filial.Valor_Salvar Is Nothing Then
            Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        End If
        If Lista_Datas.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Datas", "Adicione ao menos um intervalo de datas.")
    End Sub

    ''' <summary>
    ''' Each period with the sales dated in it (from its first to its last day, both included) and their value; a sale
    ''' falls in every period that holds its date.
    ''' </summary>
    Public Function Totalizar(Vendas As IEnumerable(Of Movimento)) As List(Of Linha_Venda_Periodo)
        Return Lista_Datas.Select(Function(P)
                                      Dim Do_Periodo = Vendas.Where(Function(M) M.Data.HasValue AndAlso M.Data.Value.Date >= P.Data_Inicial.Value.Date AndAlso
                                                                                M.Data.Value.Date <= P.Data_Final.Value.Date).ToList()
                                      Return New Linha_Venda_Periodo With {.Periodo = P.ToString(), .Vendas = Do_Periodo.Count,
                                                                           .Valor = Do_Periodo.Sum(Function(M) M.Preco_Final_Somado)}
                                  End Function).ToList()
    End Function

    ''' <summary>Reads the sales of the filters from the first period's start to the last one's end and totals them per period.</summary>
    Public Sub Pesquisar_Vendas()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
            Dim Inicio = Lista_Datas.Min(Function(P) P.Data_Inicial.Value.Date), Fim = Lista_Datas.Max(Function(P) P.Data_Final.Value.Date).AddDays(1)
            Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cli_For), Vendedor1 = Chave_Filtro(Detalhe_Vendedor1)
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Vendas = Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
                    Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso
                                      M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                      (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso
                                      (Vendedor1 = 0 OrElse M.Ordem_Vendedor1 = Vendedor1)).ToList()
                Lista = Totalizar(Vendas)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the periods totalled (Lista), one line each, with the grand totals.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Vendas em Vários Períodos - Sintético")
        Layout.Coluna("Periodo", "Período").Coluna("Vendas", "Vendas", "N0", True).Coluna("Valor", "Valor Vendido", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cli_For.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor1.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
