Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The commissions by sale: the sales (exit movements not deleted, of an operation that generates commission) of the
''' branch (required) in the period, of the seller and the commissioned person chosen (all when none), paid at once, in
''' instalments or both (Vendas_Como); each sale under its first seller with his commission 1 and, when it has one,
''' under its second seller with his commission 2, at the rates of the employees register (Funcionarios.Comissao_*):
''' on the net products at the rate for sales paid at once or in instalments, on the services at the services rate.
''' A sale is paid in instalments when an account its receipt made falls due after the sale's day.
''' </summary>
Public Class Classe_Comissoes_Por_Venda_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Comissionado As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Data_Inicio As New Detalhes_Lista_Estatica
    Public ReadOnly Property Detalhe_Data_Fim As New Detalhes_Lista_Estatica

    Public Const A_Vista As Integer = 0
    Public Const A_Prazo As Integer = 1
    Public Const Ambas As Integer = 2

    Private _Vendas_Como As Integer = A_Vista
    ''' <summary>The sales listed (the screen's "Vendas Como"): 0 paid at once, 1 in instalments, 2 both.</summary>
    Public Property Vendas_Como As Integer
        Get
            Return _Vendas_Como
        End Get
        Set(value As Integer)
            SetProperty(_Vendas_Como, value)
        End Set
    End Property

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Comissao_Venda)

    ''' <summary>The period starts on the current month, up to today.</summary>
    Public Sub Inicializacao()
        If Detalhe_Data_Inicio.Valor_Salvar Is Nothing Then Detalhe_Data_Inicio.Valor_Salvar = New Date(Date.Today.Year, Date.Today.Month, 1)
        If Detalhe_Data_Fim.Valor_Salvar Is Nothing Then Detalhe_Data_Fim.Valor_Salvar = Date.Today
    End Sub

    ''' <summary>A seller's commission on a sale: the first seller's (commission 1) or the second's (commission 2, none on the products of a sale paid in instalments).</summary>
    Public Shared Function Comissao(Venda As Movimento, Parcelada As Boolean, Vendedor As Funcionarios, Segundo_Vendedor As Boolean) As Decimal
        Dim Taxa_Produtos, Taxa_Servicos As Decimal
        If Segundo_Vendedor Then
            Taxa_Produtos = If(Parcelada, 0D, Vendedor.Comissao_Vendas_2_Vista)
            Taxa_Servicos = Vendedor.Comissao_Servicos_2_Vista
        Else
            Taxa_Produtos = If(Parcelada, Vendedor.Comissao_Vendas_Padrao_Prazo, Vendedor.Comissao_Vendas_Padrao_Vista)
            Taxa_Servicos = Vendedor.Comissao_Servicos_Padrao_Vista
        End If
        Return Math.Round((Venda.Preco_Total_Prod * Taxa_Produtos + Venda.Preco_Total_Serv * Taxa_Servicos) / 100D, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' The lines of the sales read (each with whether it was paid in instalments) of the kind asked: one under the first
    ''' seller and one under the second, of the seller chosen (all when 0), sellers by name and their sales in order.
    ''' </summary>
    Public Shared Function Calcular(Vendas As IEnumerable(Of Tuple(Of Movimento, Boolean)), Vendedores As Dictionary(Of Integer, Funcionarios),
                                    Clientes As Dictionary(Of Integer, Cli_For), Vendedor As Integer, Como As Integer) As List(Of Linha_Comissao_Venda)
        Dim Linhas As New List(Of Linha_Comissao_Venda)
        For Each Venda In Vendas.Where(Function(V) Como = Ambas OrElse V.Item2 = (Como = A_Prazo))
            Dim M = Venda.Item1
            For Each Do_Vendedor In {Tuple.Create(M.Ordem_Vendedor1, False), Tuple.Create(M.Ordem_Vendedor2, True)}
                If Do_Vendedor.Item1 = 0 OrElse (Vendedor <> 0 AndAlso Do_Vendedor.Item1 <> Vendedor) OrElse Not Vendedores.ContainsKey(Do_Vendedor.Item1) Then Continue For
                Dim F = Vendedores(Do_Vendedor.Item1)
                Linhas.Add(New Linha_Comissao_Venda With {
                    .Vendedor = F.Nome, .Sequencia = M.Sequencia, .Data = M.Data,
                    .Cliente = If(Clientes.ContainsKey(M.Ordem_Cli_For), Clientes(M.Ordem_Cli_For).Nome, ""),
                    .Comissionado = If(Clientes.ContainsKey(M.Ordem_Comissionado), Clientes(M.Ordem_Comissionado).Nome, ""),
                    .Forma = If(Venda.Item2, "A Prazo", "À Vista"),
                    .Produtos = M.Preco_Total_Prod, .Servicos = M.Preco_Total_Serv,
                    .Comissao = Comissao(M, Venda.Item2, F, Do_Vendedor.Item2)})
            Next
        Next
        Return Linhas.OrderBy(Function(L) L.Vendedor).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
    End Function

    Private Shared Function Data(Detalhe As Detalhes_Sub_Tabela, Nome_Campo As String) As Date
        Dim Texto = Convert.ToString(Detalhe.Valor_Salvar)
        If Not IsDate(Texto) Then Throw New Campo_Obrigatorio_Branco(Nome_Campo, "O campo '" & Nome_Campo & "' deve ser preenchido.")
        Return CDate(Texto).Date
    End Function

    ''' <summary>The period of the two dates (both required, the final not before the initial): Inicio, and Fim the day after the final.</summary>
    Friend Shared Sub Ler_Periodo(Detalhe_Inicio As Detalhes_Sub_Tabela, Detalhe_Fim As Detalhes_Sub_Tabela, ByRef Inicio As Date, ByRef Fim As Date)
        Inicio = Data(Detalhe_Inicio, "Data Inicial")
        Fim = Data(Detalhe_Fim, "Data Final")
        If Fim < Inicio Then Throw New Campo_Obrigatorio_Branco("Data Final", "A data final não pode ser anterior à data inicial.")
        Fim = Fim.AddDays(1)
    End Sub

    ''' <summary>
    ''' The lines (Calcular) of the sales read, each paid in instalments when an account its receipt made falls due after
    ''' the sale's day, with their sellers and customers read from the database.
    ''' </summary>
    Friend Shared Function Calcular(Contexto As S9DbContext, Vendas As List(Of Movimento), Vendedor As Integer, Como As Integer) As List(Of Linha_Comissao_Venda)
        Dim Ordens = Vendas.Select(Function(M) M.Ordem).ToList()
        Dim Parceladas = (From R In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)()
                          Join C In Contexto.Set(Of Financeiro_Contas)() On C.Ordem_Formas_Recebimento_Pagamento_Origem Equals R.Ordem
                          Join M In Contexto.Set(Of Movimento)() On R.Ordem_Movimento Equals M.Ordem
                          Where Ordens.Contains(R.Ordem_Movimento) AndAlso C.Data_Vencimento > M.Data
                          Select R.Ordem_Movimento).Distinct().ToList()
        Dim Ordens_Vendedores = Vendas.SelectMany(Function(M) {M.Ordem_Vendedor1, M.Ordem_Vendedor2}).Distinct().ToList()
        Dim Vendedores = Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens_Vendedores.Contains(F.Ordem)).ToList().ToDictionary(Function(F) F.Ordem)
        Dim Ordens_Clientes = Vendas.SelectMany(Function(M) {M.Ordem_Cli_For, M.Ordem_Comissionado}).Distinct().ToList()
        Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens_Clientes.Contains(C.Ordem)).ToList().ToDictionary(Function(C) C.Ordem)
        Return Calcular(Vendas.Select(Function(M) Tuple.Create(M, Parceladas.Contains(M.Ordem))), Vendedores, Clientes, Vendedor, Como)
    End Function

    ''' <summary>The layout of the lines (Linha_Comissao_Venda) under each seller, with the period, branch, seller and commissioned person chosen.</summary>
    Friend Shared Function Novo_Layout(Titulo As String, Detalhe_Data_Inicio As Detalhes_Sub_Tabela, Detalhe_Data_Fim As Detalhes_Sub_Tabela,
                                       Detalhe_Filial As Detalhes_Sub_Tabela, Detalhe_Vendedor As Detalhes_Sub_Tabela, Detalhe_Comissionado As Detalhes_Sub_Tabela) As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio(Titulo)
        Layout.Campo_Grupo = "Vendedor"
        Layout.Titulo_Grupo = "Vendedor: "
        Layout.Coluna("Sequencia", "Venda").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cliente", "Cliente").Coluna("Comissionado", "Comissionado").
            Coluna("Forma", "Vendas Como").Coluna("Produtos", "Produtos", "N2", True).Coluna("Servicos", "Serviços", "N2", True).Coluna("Comissao", "Comissão", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Período", Convert.ToString(Detalhe_Data_Inicio.Valor_Salvar) & " a " & Convert.ToString(Detalhe_Data_Fim.Valor_Salvar))
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Layout.Filtro("Comissionado", Detalhe_Comissionado.Valor_Detalhe)
        Return Layout
    End Function

    ''' <summary>
    ''' The sales (exit movements not deleted, of an operation that generates commission) of the branch (0: all) in the
    ''' period, of the seller (first or second) and of the commissioned person (0: any). A movement keeps no commissioned
    ''' person of its own: its items name him (View_Movimento_Prod_Serv.Ordem_Comissionado).
    ''' </summary>
    Public Shared Function Consulta_Vendas(Contexto As S9DbContext, Filial As Integer, Inicio As Date, Fim As Date, Vendedor As Integer, Comissionado As Integer) As IQueryable(Of Movimento)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)()
        Return From M In Contexto.Set(Of Movimento)().AsNoTracking()
               Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
               Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
               Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso O.Movimenta_Comissao <> 0 AndAlso
                     (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                     (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor OrElse M.Ordem_Vendedor2 = Vendedor) AndAlso
                     (Comissionado = 0 OrElse Itens.Any(Function(I) I.Ordem_Movimento = M.Ordem AndAlso Not I.Linha_Excluida AndAlso I.Ordem_Comissionado = Comissionado))
               Select M
    End Function

    ''' <summary>The commissioned person of a sale from those its items name: the one chosen (Escolhido) when they name him, else the first.</summary>
    Public Shared Function Comissionado_Dos_Itens(Comissionados As IEnumerable(Of Integer), Escolhido As Integer) As Integer
        If Escolhido <> 0 AndAlso Comissionados.Contains(Escolhido) Then Return Escolhido
        Return Comissionados.FirstOrDefault(Function(C) C <> 0)
    End Function

    ''' <summary>Fills each sale read with its commissioned person (Movimento.Ordem_Comissionado, no column), read from its items.</summary>
    Friend Shared Sub Ler_Comissionados(Contexto As S9DbContext, Vendas As IEnumerable(Of Movimento), Escolhido As Integer)
        Dim Ordens = Vendas.Select(Function(M) M.Ordem).Distinct().ToList()
        Dim Dos_Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().
            Where(Function(I) Ordens.Contains(I.Ordem_Movimento) AndAlso Not I.Linha_Excluida AndAlso I.Ordem_Comissionado <> 0).
            Select(Function(I) New With {I.Ordem_Movimento, I.Numero_Linha, I.Ordem_Comissionado}).ToList().
            GroupBy(Function(I) I.Ordem_Movimento).
            ToDictionary(Function(G) G.Key, Function(G) Comissionado_Dos_Itens(G.OrderBy(Function(I) I.Numero_Linha).Select(Function(I) I.Ordem_Comissionado), Escolhido))
        For Each Venda In Vendas
            If Dos_Itens.ContainsKey(Venda.Ordem) Then Venda.Ordem_Comissionado = Dos_Itens(Venda.Ordem)
        Next
    End Sub

    ''' <summary>Checks the fields and reads the sales with their sellers' commissions (Linhas); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar()
        Dim Filial = Chave_Filtro(Detalhe_Filial)
        If Filial = 0 Then
            If Convert.ToString(Detalhe_Filial.Valor_Chave).Trim() <> "" Then Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
            Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        End If
        Dim Inicio, Fim As Date
        Ler_Periodo(Detalhe_Data_Inicio, Detalhe_Data_Fim, Inicio, Fim)

        Dim Erro As Exception = Nothing
        Try
            Dim Vendedor = Chave_Filtro(Detalhe_Vendedor), Comissionado = Chave_Filtro(Detalhe_Comissionado)
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Vendas = Consulta_Vendas(Contexto, Filial, Inicio, Fim, Vendedor, Comissionado).ToList()
                Ler_Comissionados(Contexto, Vendas, Comissionado)
                Linhas = Calcular(Contexto, Vendas, Vendedor, Vendas_Como)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the lines read, the sales under each seller with his commission and the totals.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout = Novo_Layout("Comissões por Venda", Detalhe_Data_Inicio, Detalhe_Data_Fim, Detalhe_Filial, Detalhe_Vendedor, Detalhe_Comissionado)
        Layout.Filtro("Vendas Como", {"À Vista", "A Prazo", "Ambas"}(Math.Max(0, Math.Min(2, Vendas_Como))))
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
