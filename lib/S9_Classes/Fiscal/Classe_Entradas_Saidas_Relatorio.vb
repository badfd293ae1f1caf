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

    ''' <summary>The date the period is of: the movement's, or the day its stock was effected (of entries and of exits).</summary>
    Public ReadOnly Property Lista_Considerar_Data As String() = {"Data do movimento", "Efetivação do estoque"}
    Public Property Considerar_Data_Entrada As String = "Data do movimento"
    Public Property Considerar_Data_Saida As String = "Data do movimento"
    ''' <summary>The order of the exits: by date, number, customer or the larger value first.</summary>
    Public ReadOnly Property Lista_Ordenacao_Saida As String() = {"Data", "Sequência", "Cliente", "Valor"}
    Public Property Ordenacao_Saida As String = "Data"
    ''' <summary>The report by product takes the products and/or the services.</summary>
    Public Property Produtos As Boolean = True
    Public Property Servicos As Boolean = True
    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>A choice of the fiscal tab (0: all; 1: the movements that have it; 2: those that have not).</summary>
    Public Class Opcao_Fiscal
        Public Property Ordem As Integer
        Public Property Descricao As String
    End Class

    Private Shared Function Opcoes(Todos As String, Com As String, Sem As String) As Opcao_Fiscal()
        Return {New Opcao_Fiscal With {.Ordem = 0, .Descricao = Todos}, New Opcao_Fiscal With {.Ordem = 1, .Descricao = Com}, New Opcao_Fiscal With {.Ordem = 2, .Descricao = Sem}}
    End Function

    ''' <summary>The fiscal tab: with or without a fiscal coupon (CF-e, NFC-e or ECF coupon not cancelled), a printed note
    ''' (NF-e or model 1 numbered, not cancelled), a note model chosen, the stock effected, the finance effected.</summary>
    Public ReadOnly Property Lista_Cupom_Fiscal As Opcao_Fiscal() = Opcoes("Todos", "Com cupom fiscal", "Sem cupom fiscal")
    Public Property Cupom_Fiscal As Integer
    Public ReadOnly Property Lista_Notas_Impressas As Opcao_Fiscal() = Opcoes("Todas", "Notas impressas", "Notas não impressas")
    Public Property Notas_Impressas As Integer
    Public ReadOnly Property Lista_Notas As Opcao_Fiscal() = Opcoes("Todos", "Com nota", "Sem nota")
    Public Property Notas As Integer
    Public ReadOnly Property Lista_Estoque As Opcao_Fiscal() = Opcoes("Todos", "Estoque efetivado", "Estoque não efetivado")
    Public Property Estoque As Integer
    Public ReadOnly Property Lista_Financeiro As Opcao_Fiscal() = Opcoes("Todos", "Financeiro efetivado", "Financeiro não efetivado")
    Public Property Financeiro As Integer

    ''' <summary>The movements of the fiscal tab's choices, Documentos being their fiscal documents.</summary>
    Public Function Filtrar_Fiscais(Consulta As IQueryable(Of Movimento), Documentos As IQueryable(Of Movimento_Documentos_Fiscais)) As IQueryable(Of Movimento)
        Dim Cupons = {Classe_Movimento_Documentos_Fiscais.Modelo_Cupom_Fiscal, "59", "65"}, Modelos_Nota = {"55", "01", "1"}
        If Cupom_Fiscal <> 0 Then
            Dim Com = Cupom_Fiscal = 1
            Consulta = Consulta.Where(Function(M) Documentos.Any(Function(D) D.Ordem_Movimento = M.Ordem AndAlso Cupons.Contains(D.Modelo) AndAlso Not D.Documento_Cancelado) = Com)
        End If
        If Notas_Impressas <> 0 Then
            Dim Com = Notas_Impressas = 1
            Consulta = Consulta.Where(Function(M) Documentos.Any(Function(D) D.Ordem_Movimento = M.Ordem AndAlso Modelos_Nota.Contains(D.Modelo) AndAlso D.Numero <> "" AndAlso
                                                                               Not D.Documento_Cancelado) = Com)
        End If
        If Notas <> 0 Then
            Dim Com = Notas = 1
            Consulta = Consulta.Where(Function(M) (M.Modelo_Nota IsNot Nothing AndAlso M.Modelo_Nota <> "") = Com)
        End If
        If Estoque <> 0 Then
            Dim Com = Estoque = 1
            Consulta = Consulta.Where(Function(M) (M.Efetivado_Estoque.HasValue AndAlso M.Efetivado_Estoque.Value) = Com)
        End If
        If Financeiro <> 0 Then
            Dim Com = Financeiro = 1
            Consulta = Consulta.Where(Function(M) M.Efetivado_Financeiro = Com)
        End If
        Return Consulta
    End Function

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
        Dim Pela_Efetivacao = If(Entradas, Considerar_Data_Entrada, Considerar_Data_Saida) = "Efetivação do estoque"
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Consulta = Filtrar_Fiscais(Contexto.Set(Of Movimento)().AsNoTracking(), Contexto.Set(Of Movimento_Documentos_Fiscais)()).
                Where(Function(M) M.Entrada_Saida = Tipo AndAlso M.Ordem_Filial = Ordem_Filial)
            If Pela_Efetivacao Then
                Consulta = Consulta.Where(Function(M) M.Data_Passou_Efetivacao_Estoque >= Inicio AndAlso M.Data_Passou_Efetivacao_Estoque < Fim)
            Else
                Consulta = Consulta.Where(Function(M) M.Data >= Inicio AndAlso M.Data < Fim)
            End If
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
            Dim Linhas = Consulta.OrderBy(Function(M) M.Data).ThenBy(Function(M) M.Sequencia).
                Select(Function(M) New Linha_Entradas_Saidas_Relatorio With {
                    .Ordem_Movimento = M.Ordem, .Sequencia = M.Sequencia, .Data = M.Data, .Ordem_Cli_For = M.Ordem_Cli_For,
                    .Nome_Cli_For = Pessoas.Where(Function(C) C.Ordem = M.Ordem_Cli_For).Select(Function(C) C.Nome).FirstOrDefault(),
                    .Natureza = Vistas.Where(Function(V) V.Ordem_Movimento = M.Ordem).Join(Lista_Operacoes, Function(V) V.Ordem_Operacao, Function(O) O.Ordem, Function(V, O) O.Nome).FirstOrDefault(),
                    .Valor_Total = M.Preco_Final_Somado}).ToList()
            If Entradas Then Return Linhas
            Select Case Ordenacao_Saida
                Case "Sequência" : Return Linhas.OrderBy(Function(L) L.Sequencia).ToList()
                Case "Cliente" : Return Linhas.OrderBy(Function(L) L.Nome_Cli_For).ThenBy(Function(L) L.Data).ToList()
                Case "Valor" : Return Linhas.OrderByDescending(Function(L) L.Valor_Total).ToList()
            End Select
            Return Linhas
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
        Dim Posicao = Lista.Select(Function(L, I) New With {L.Ordem_Movimento, I}).ToDictionary(Function(X) X.Ordem_Movimento, Function(X) X.I)
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Dim Com_Produtos = Produtos, Com_Servicos = Servicos
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().
                Where(Function(I) Ordens.Contains(I.Ordem_Movimento) AndAlso (Ordem_Prod_Serv = 0 OrElse I.Ordem_Prod_Serv = Ordem_Prod_Serv) AndAlso
                                  If(I.Tipo = Servico, Com_Servicos, Com_Produtos)).ToList()
            Dim Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Itens.Select(Function(I) I.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
            Lista = Itens.OrderBy(Function(I) Posicao(I.Ordem_Movimento)).ThenBy(Function(I) I.Numero_Linha).
                Select(Function(I)
                           Dim M = Movimentos(I.Ordem_Movimento)
                           Return New Linha_Entradas_Saidas_Relatorio With {
                               .Ordem_Movimento = M.Ordem_Movimento, .Sequencia = M.Sequencia, .Data = M.Data, .Ordem_Cli_For = M.Ordem_Cli_For,
                               .Nome_Cli_For = M.Nome_Cli_For, .Natureza = M.Natureza, .Valor_Total = M.Valor_Total,
                               .Codigo_Prod_Serv = Codigo(I.Codigo), .Nome_Prod_Serv = I.Nome, .Quantidade = I.Quantidade,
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
