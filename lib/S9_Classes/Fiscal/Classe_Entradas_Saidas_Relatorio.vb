Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the entry or exit movements of a branch in a period (the kind of the screen: Entrada the entries,
''' else the exits), of the customer or supplier, product, number and operations chosen. Pesquisar_Movimento_Entrada_Saida
''' checks the filters and reads the movements into Lista (Pesquisa_Concluida tells the screen); Retorna_Lista_Prod_Serv
''' reads their items when a product was chosen; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Entradas_Saidas_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private ReadOnly _Tipo_Movimento As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento

    Public Sub New(Tipo_Movimento As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento)
        _Tipo_Movimento = Tipo_Movimento
        Dim Conexao = S9DbContext.Conexao
        Detalhe_Filial = New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Cli_For = New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Prod_Serv = New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Caixa = New Detalhes_Sub_Tabela(Of Caixas)(Conexao, "Codigo", "Nome", "Ordem")
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial IsNot Nothing Then
            Detalhe_Filial.Valor_Salvar = CInt(Filial.Ordem)
            Detalhe_Filial.Valor_Chave = Filial.Codigo
            Detalhe_Filial.Valor_Detalhe = Filial.Nome
        End If
        Data_Inicial = Date.Today.AddDays(1 - Date.Today.Day)
        Data_Final = Date.Today
    End Sub

    ''' <summary>True for the report of entries (purchases), False for exits.</summary>
    Public ReadOnly Property Entradas As Boolean
        Get
            Return _Tipo_Movimento = Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada
        End Get
    End Property

#Region "Filtros"
    Public ReadOnly Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
    Public ReadOnly Property Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For)
    Public ReadOnly Property Detalhe_Prod_Serv As Detalhes_Sub_Tabela(Of Prod_Serv)
    Public ReadOnly Property Detalhe_Caixa As Detalhes_Sub_Tabela(Of Caixas)
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    ''' <summary>The number of one movement (0: all).</summary>
    Public Property Sequencia As Integer
    ''' <summary>The kinds of report: the movements alone or with their products.</summary>
    Public ReadOnly Property Tipos_Relatorio As String() = {"Resumido", "Detalhado por produto"}
    Public Property Tipo_Relatorio_Entrada As String = "Resumido"
    Public Property Tipo_Relatorio_Saida As String = "Resumido"

    ''' <summary>The operations whose movements the report takes (none: all).</summary>
    Public ReadOnly Property Lista_Operacoes_Selecionadas As New ObservableCollection(Of Operacoes)

    ''' <summary>Adds the operations to the list; returns the names of those already in it ("" when all were added).</summary>
    Public Function Adicionar_Operacao_Lista_Selecionadas(Operacoes As IEnumerable(Of Operacoes)) As String
        Dim Repetidas As New List(Of String)
        For Each Operacao In Operacoes
            If Lista_Operacoes_Selecionadas.Any(Function(O) O.Ordem = Operacao.Ordem) Then
                Repetidas.Add(Operacao.Nome)
            Else
                Lista_Operacoes_Selecionadas.Add(Operacao)
            End If
        Next
        If Repetidas.Count = 0 Then Return ""
        Return "As operações já estavam na lista: " & String.Join(", ", Repetidas) & "."
    End Function

    Public Sub Remover_Operacao_Lista_Selecionadas(Operacoes As IEnumerable(Of Operacoes))
        For Each Operacao In Operacoes.ToList()
            Lista_Operacoes_Selecionadas.Remove(Operacao)
        Next
    End Sub

    Private ReadOnly Property Detalhado As Boolean
        Get
            Return If(Entradas, Tipo_Relatorio_Entrada, Tipo_Relatorio_Saida) = Tipos_Relatorio(1)
        End Get
    End Property
#End Region

#Region "Pesquisa"
    ''' <summary>The lines read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Entradas_Saidas_Relatorio)

    ''' <summary>
    ''' Checks the filters (branch, initial and final dates required; the period in order) and reads the movements of
    ''' the branch, kind and period, of the customer or supplier, number, operations (by the nature of the operation)
    ''' and product chosen, by date and number. Pesquisa_Concluida tells the end, or the error of the reading.
    ''' </summary>
    Public Sub Pesquisar_Movimento_Entrada_Saida()
        Dim Ordem_Filial As Integer = CInt(If(Detalhe_Filial.Valor_Salvar, 0))
        If Ordem_Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Data_Inicial.Value.Date > Data_Final.Value.Date Then Throw New Campo_Incorreto("Data Inicial", "A data inicial é maior que a data final.")

        Dim Erro As Exception = Nothing
        Try
            Lista = Ler_Movimentos(Ordem_Filial)
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Argumentos As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Argumentos)
        If Erro IsNot Nothing AndAlso Not Argumentos.Handled Then Throw Erro
    End Sub

    Private Function Ler_Movimentos(Ordem_Filial As Integer) As List(Of Linha_Entradas_Saidas_Relatorio)
        Dim Tipo As String = If(Entradas, "E", "S")
        Dim Inicio As Date = Data_Inicial.Value.Date, Fim As Date = Data_Final.Value.Date.AddDays(1)
        Dim Ordem_Cli_For As Integer = CInt(If(Detalhe_Cli_For.Valor_Salvar, 0))
        Dim Ordem_Prod_Serv As Integer = CInt(If(Detalhe_Prod_Serv.Valor_Salvar, 0))
        Dim Seq As Integer = Sequencia
        Dim Ordens_Operacoes As List(Of Integer) = Lista_Operacoes_Selecionadas.Select(Function(O) O.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Consulta = Contexto.Set(Of Movimento)().AsNoTracking().
                Where(Function(M) M.Entrada_Saida = Tipo AndAlso M.Ordem_Filial = Ordem_Filial AndAlso M.Data >= Inicio AndAlso M.Data < Fim)
            If Ordem_Cli_For <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Cli_For = Ordem_Cli_For)
            If Seq <> 0 Then Consulta = Consulta.Where(Function(M) M.Sequencia = Seq)
            ' The movement's operation is read from the search view (the movement's Natureza_Movimento is the addressee's kind).
            Dim Vistas = Contexto.Set(Of View_Movimento_Pesquisa)()
            If Ordens_Operacoes.Count > 0 Then Consulta = Consulta.Where(Function(M) Vistas.Any(Function(V) V.Ordem_Movimento = M.Ordem AndAlso Ordens_Operacoes.Contains(V.Ordem_Operacao)))
            If Ordem_Prod_Serv <> 0 Then
                Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)()
                Consulta = Consulta.Where(Function(M) Itens.Any(Function(I) I.Ordem_Movimento = M.Ordem AndAlso I.Ordem_Prod_Serv = Ordem_Prod_Serv))
            End If
            Dim Pessoas = Contexto.Set(Of Cli_For)()
            Dim Lista_Operacoes = Contexto.Set(Of Operacoes)()
            Return Consulta.OrderBy(Function(M) M.Data).ThenBy(Function(M) M.Sequencia).
                Select(Function(M) New Linha_Entradas_Saidas_Relatorio With {
                    .Ordem_Movimento = M.Ordem, .Sequencia = M.Sequencia, .Data = M.Data, .Ordem_Cli_For = M.Ordem_Cli_For,
                    .Nome_Cli_For = Pessoas.Where(Function(C) C.Ordem = M.Ordem_Cli_For).Select(Function(C) C.Nome).FirstOrDefault(),
                    .Natureza = Lista_Operacoes.Where(Function(O) Vistas.Any(Function(V) V.Ordem_Movimento = M.Ordem AndAlso V.Ordem_Operacao = O.Ordem)).Select(Function(O) O.Nome).FirstOrDefault(),
                    .Valor_Total = M.Preco_Final_Somado}).ToList()
        End Using
    End Function

    ''' <summary>
    ''' For the report by product, replaces the movements read by one line per item of them (of the product chosen,
    ''' when one was), with the movement's data; the report of movements alone keeps them as they are.
    ''' </summary>
    Public Sub Retorna_Lista_Prod_Serv()
        If Not Detalhado OrElse Lista.Count = 0 Then Exit Sub
        Dim Ordens = Lista.Select(Function(L) L.Ordem_Movimento).ToList()
        Dim Ordem_Prod_Serv As Integer = CInt(If(Detalhe_Prod_Serv.Valor_Salvar, 0))
        Dim Movimentos = Lista.ToDictionary(Function(L) L.Ordem_Movimento)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().
                Where(Function(I) Ordens.Contains(I.Ordem_Movimento) AndAlso (Ordem_Prod_Serv = 0 OrElse I.Ordem_Prod_Serv = Ordem_Prod_Serv)).ToList()
            Lista = Itens.OrderBy(Function(I) Movimentos(I.Ordem_Movimento).Data).ThenBy(Function(I) Movimentos(I.Ordem_Movimento).Sequencia).ThenBy(Function(I) I.Numero_Linha).
                Select(Function(I)
                           Dim M = Movimentos(I.Ordem_Movimento)
                           Return New Linha_Entradas_Saidas_Relatorio With {
                               .Ordem_Movimento = M.Ordem_Movimento, .Sequencia = M.Sequencia, .Data = M.Data, .Ordem_Cli_For = M.Ordem_Cli_For,
                               .Nome_Cli_For = M.Nome_Cli_For, .Natureza = M.Natureza, .Valor_Total = M.Valor_Total,
                               .Codigo_Prod_Serv = I.Codigo, .Nome_Prod_Serv = I.Nome, .Quantidade = I.Quantidade,
                               .Preco_Unitario = I.Preco_Unitario, .Preco_Total = I.Preco_Total_Com_Desconto}
                       End Function).ToList()
        End Using
    End Sub
#End Region

    ''' <summary>Prints the lines read: the movements with their totals, or their items grouped by movement.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio(If(Entradas, "Relatório de Entradas", "Relatório de Saídas"))
        If Detalhado Then
            Layout.Campo_Grupo = "Sequencia+Nome_Cli_For"
            Layout.Titulo_Grupo = "Sequência: "
            Layout.Coluna("Codigo_Prod_Serv", "Código").Coluna("Nome_Prod_Serv", "Produto/Serviço").
                Coluna("Quantidade", "Qtde", "N3", True).Coluna("Preco_Unitario", "Preço Unit.", "N2").Coluna("Preco_Total", "Total", "N2", True)
        Else
            Layout.Coluna("Sequencia", "Sequência").Coluna("Data", "Data", "d").Coluna("Nome_Cli_For", If(Entradas, "Fornecedor", "Cliente")).
                Coluna("Natureza", "Operação").Coluna("Valor_Total", "Total", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Período", Data_Inicial.Value.ToString("d") & " a " & Data_Final.Value.ToString("d"))
        Layout.Filtro(If(Entradas, "Fornecedor", "Cliente"), Detalhe_Cli_For.Valor_Detalhe)
        Layout.Filtro("Produto/Serviço", Detalhe_Prod_Serv.Valor_Detalhe)
        If Lista_Operacoes_Selecionadas.Count > 0 Then Layout.Filtro("Operações", String.Join(", ", Lista_Operacoes_Selecionadas.Select(Function(O) O.Nome)))
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
