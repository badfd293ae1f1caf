Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the consignments still open of a branch (required): for outputs (Entrada_Saida Saida) the goods consigned
''' to customers, for inputs (Entrada) those consigned to us by suppliers. Each product of a consignment with what was
''' sent, what came back and what was sold (bought, for inputs) and the balance still consigned; the returns and sales
''' of a party settle its consignments of the same product (colour, size, edition) oldest first, as the settlement
''' settles the whole balance. The consignments dated in the period (Data_Inicial to Data_Final), or whose next
''' settlement falls in it with Trocar_Data (Corporate), of the party, product, maker, kind of product, classification
''' filters and sequence chosen (all when none). Tipo_Layout: each consignment with its products (Analitico), one line
''' per consignment (Sintetico) or per product (Por_Produto, Corporate). Pesquisar_Consignacoes checks the choices,
''' reads the consignments (Lista) and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Consignacoes_Relatorios
    Inherits Classe_Relatorio_Periodo

    Public Enum Ordens
        <Enumerador(1, "Data")> Data = 1
        <Enumerador(2, "Sequência")> Sequencia = 2
        <Enumerador(3, "Cliente/Fornecedor")> Cli_For = 3
    End Enum

    ''' <summary>What a movement of the party does to its consignments.</summary>
    Public Enum Tipos_Movimento_Consignacao
        Nenhum
        Consignacao
        Devolucao
        Venda
    End Enum

    ''' <summary>Ex is Nothing when the search succeeded.</summary>
    Public Event Pesquisa_Concluida(Ex As Exception)

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    ''' <summary>The consignments, their returns and their sales, by side, as "E|kind" or "S|kind".</summary>
    Private Shared ReadOnly Consignacoes_Saida As String() = Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Consignado, Enumerador.Operacao_Saida.Consignado_Aberto,
        Enumerador.Operacao_Saida.Saida_Consignacao, Enumerador.Operacao_Saida.Remessas_Consig)
    Private Shared ReadOnly Devolucoes_Saida As String() = Chaves(Enumerador.Tipos_Operacao.Entrada, Enumerador.Operacao_Entrada.Devolucao_Consignacao,
        Enumerador.Operacao_Entrada.Entrada_Devolucao_Consignacao, Enumerador.Operacao_Entrada.Devolucao_Consignado)
    Private Shared ReadOnly Vendas_Saida As String() = Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Venda_Consignado)
    Private Shared ReadOnly Consignacoes_Entrada As String() = Chaves(Enumerador.Tipos_Operacao.Entrada, Enumerador.Operacao_Entrada.Consignado)
    Private Shared ReadOnly Devolucoes_Entrada As String() = Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Saida_Devolucao_Consignacao,
        Enumerador.Operacao_Saida.DEVOLUCAO_CONSIGNACAO, Enumerador.Operacao_Saida.Devolucao_Consignado)
    Private Shared ReadOnly Compras_Entrada As String() = Chaves(Enumerador.Tipos_Operacao.Entrada, Enumerador.Operacao_Entrada.Compra_Consignado)

    Public Sub New(Tipo_Entrada_Saida As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento)
        Entrada_Saida = If(Tipo_Entrada_Saida = Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada_Normal, Enumerador.Tipos_Operacao.Entrada, Enumerador.Tipos_Operacao.Saida)
    End Sub

    ''' <summary>Saida: the goods consigned to customers; Entrada: the goods consigned to us by suppliers.</summary>
    Public ReadOnly Property Entrada_Saida As Enumerador.Tipos_Operacao

    Public ReadOnly Property Detalhe_Filiais As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    ''' <summary>The customer (supplier, for inputs) of the consignments.</summary>
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricantes As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classes As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasses As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familias As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The product chosen (0: all).</summary>
    Public Property Ordem_Prod_Serv As Integer
    ''' <summary>The sequence of one consignment (0: all).</summary>
    Public Property Sequencia As Integer
    ''' <summary>The period is of the next settlement of the consignments, not of their date (Corporate).</summary>
    Public Property Trocar_Data As Boolean

    Public ReadOnly Property Lista_Layouts As Lista_Combo = Ex_Enumeradores.Listar(Of Tipo_Layout_Consignacao)(Nothing)
    Public Property Tipo_Layout As Tipo_Layout_Consignacao = Tipo_Layout_Consignacao.Analitico

    ''' <summary>The kinds of product offered, by the code products keep in Prod_Serv.Tipo ("": all of them).</summary>
    Public ReadOnly Property Lista_Tipos_Produto As New Dictionary(Of String, String) From {
        {"", "Todos"},
        {CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade)), "Grade"},
        {CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)), "Lote"},
        {CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)), "Série"},
        {CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao)), "Edição"}}
    Public Property Tipo_Produto As String = ""

    Public ReadOnly Property Lista_Ordens As Lista_Combo = Ex_Enumeradores.Listar(Of Ordens)(Nothing)
    Public Property Ordem As Ordens = Ordens.Data

    ''' <summary>The names the settings give the three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    ''' <summary>The products of the open consignments read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Consignacao_Relatorio)

    Private Shared Function Chaves(Lado As Enumerador.Tipos_Operacao, ParamArray Tipos As [Enum]()) As String()
        Return Tipos.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(Lado)) & "|" & CStr(Ex_Enumeradores.Ler_Codigo(T))).ToArray()
    End Function

    ''' <summary>The keys ("E|kind" or "S|kind") of what matters to the consignments of the side: the consignments, their returns and their sales (purchases, for inputs).</summary>
    Private Shared Function Chaves_Consignacao(Lado As Enumerador.Tipos_Operacao) As IEnumerable(Of String)
        Return If(Lado = Enumerador.Tipos_Operacao.Entrada, Consignacoes_Entrada.Concat(Devolucoes_Entrada).Concat(Compras_Entrada), Consignacoes_Saida.Concat(Devolucoes_Saida).Concat(Vendas_Saida))
    End Function

    ''' <summary>
    ''' The movements whose direction and kind (Entrada_Saida, Tipo_Operacao) are among those that matter to the consignments of
    ''' the side (Chaves_Consignacao), filtered in the query; Tipo_Movimento tells what each one is.
    ''' </summary>
    Public Shared Function Movimentos_Consignacao(Movimentos As IQueryable(Of Movimento), Lado As Enumerador.Tipos_Operacao) As IQueryable(Of Movimento)
        Dim Pares = Chaves_Consignacao(Lado).Select(Function(C) C.Split("|"c)).ToList()
        Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada)), Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Tipos_Entrada = Pares.Where(Function(P) P(0) = Entrada).Select(Function(P) P(1)).ToList()
        Dim Tipos_Saida = Pares.Where(Function(P) P(0) = Saida).Select(Function(P) P(1)).ToList()
        Return Movimentos.Where(Function(M) (M.Entrada_Saida = Entrada AndAlso Tipos_Entrada.Contains(M.Tipo_Operacao)) OrElse
                                            (M.Entrada_Saida = Saida AndAlso Tipos_Saida.Contains(M.Tipo_Operacao)))
    End Function

    ''' <summary>What a movement of that direction ("E"/"S") and kind of operation is to the consignments of the side.</summary>
    Public Shared Function Tipo_Movimento(Lado As Enumerador.Tipos_Operacao, Entrada_Saida As String, Tipo_Operacao As String) As Tipos_Movimento_Consignacao
        Dim Chave = Entrada_Saida & "|" & Tipo_Operacao
        Dim Entrada = Lado = Enumerador.Tipos_Operacao.Entrada
        If If(Entrada, Consignacoes_Entrada, Consignacoes_Saida).Contains(Chave) Then Return Tipos_Movimento_Consignacao.Consignacao
        If If(Entrada, Devolucoes_Entrada, Devolucoes_Saida).Contains(Chave) Then Return Tipos_Movimento_Consignacao.Devolucao
        If If(Entrada, Compras_Entrada, Vendas_Saida).Contains(Chave) Then Return Tipos_Movimento_Consignacao.Venda
        Return Tipos_Movimento_Consignacao.Nenhum
    End Function

    ''' <summary>
    ''' The consigned products given (each with what was Enviado) settled by the returns and sales of the same party and
    ''' product (colour, size, edition), in the order of their dates: each settles the oldest consignments still open
    ''' first. Only what is still consigned (Saldo above 0) is returned, with its value at the consignment's price.
    ''' </summary>
    Public Shared Function Consignacoes_Abertas(Consignados As IEnumerable(Of Linha_Consignacao_Relatorio),
                                                Acertos As IEnumerable(Of (Ordem_Cli_For As Integer, Ordem_Prod_Serv As Integer, Ordem_Cor As Integer, Ordem_Tamanho As Integer, Ordem_Edicao As Integer,
                                                                           Data As Date, Tipo As Tipos_Movimento_Consignacao, Quantidade As Decimal))) As List(Of Linha_Consignacao_Relatorio)
        Dim Linhas = Consignados.OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
        For Each L In Linhas
            L.Devolvido = 0
            L.Vendido = 0
            L.Saldo = L.Enviado
        Next
        For Each Acerto In Acertos.OrderBy(Function(A) A.Data)
            Dim Resta = Acerto.Quantidade
            For Each L In Linhas.Where(Function(X) X.Ordem_Cli_For = Acerto.Ordem_Cli_For AndAlso X.Ordem_Prod_Serv = Acerto.Ordem_Prod_Serv AndAlso X.Ordem_Cor = Acerto.Ordem_Cor AndAlso
                                                   X.Ordem_Tamanho = Acerto.Ordem_Tamanho AndAlso X.Ordem_Edicao = Acerto.Ordem_Edicao AndAlso X.Saldo > 0)
                If Resta <= 0 Then Exit For
                Dim Quantidade = Math.Min(Resta, L.Saldo)
                If Acerto.Tipo = Tipos_Movimento_Consignacao.Devolucao Then L.Devolvido += Quantidade Else L.Vendido += Quantidade
                L.Saldo -= Quantidade
                Resta -= Quantidade
            Next
        Next
        Dim Abertas = Linhas.Where(Function(L) L.Saldo > 0).ToList()
        For Each L In Abertas
            L.Valor_Saldo = Math.Round(L.Saldo * L.Preco_Unitario, 2)
        Next
        Return Abertas
    End Function

    ''' <summary>The products of each consignment summed in one line (Sintetico) or of each product (Por_Produto); Analitico keeps them.</summary>
    Public Shared Function Montar_Layout(Linhas As IEnumerable(Of Linha_Consignacao_Relatorio), Layout As Tipo_Layout_Consignacao) As List(Of Linha_Consignacao_Relatorio)
        Select Case Layout
            Case Tipo_Layout_Consignacao.Sintetico
                Return Linhas.GroupBy(Function(L) New With {Key L.Sequencia, Key L.Data, Key L.Ordem_Cli_For}).
                    Select(Function(G) Soma(G, New Linha_Consignacao_Relatorio With {.Sequencia = G.Key.Sequencia, .Data = G.Key.Data, .Ordem_Cli_For = G.Key.Ordem_Cli_For,
                                                                                      .Proximo_Acerto = G.First().Proximo_Acerto, .Cli_For = G.First().Cli_For})).ToList()
            Case Tipo_Layout_Consignacao.Por_Produto
                Return Linhas.GroupBy(Function(L) L.Codigo & " " & L.Produto).OrderBy(Function(G) G.First().Produto).
                    Select(Function(G) Soma(G, New Linha_Consignacao_Relatorio With {.Codigo = G.First().Codigo, .Produto = G.First().Produto})).ToList()
            Case Else
                Return Linhas.ToList()
        End Select
    End Function

    Private Shared Function Soma(Linhas As IEnumerable(Of Linha_Consignacao_Relatorio), Linha As Linha_Consignacao_Relatorio) As Linha_Consignacao_Relatorio
        Linha.Enviado = Linhas.Sum(Function(L) L.Enviado)
        Linha.Devolvido = Linhas.Sum(Function(L) L.Devolvido)
        Linha.Vendido = Linhas.Sum(Function(L) L.Vendido)
        Linha.Saldo = Linhas.Sum(Function(L) L.Saldo)
        Linha.Valor_Saldo = Linhas.Sum(Function(L) L.Valor_Saldo)
        Return Linha
    End Function

    ''' <summary>Checks the choices under the field names the screen marks.</summary>
    Public Sub Validar()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filiais.Valor_Chave)) AndAlso Detalhe_Filiais.Valor_Salvar Is Nothing Then
            Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        End If
        If Chave_Filtro(Detalhe_Filiais) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
        If Tipo_Layout = Tipo_Layout_Consignacao.Por_Produto AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then
            Throw New Campo_Corporate("Layout", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
        If Trocar_Data AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then
            Throw New Campo_Corporate("Proximo Acerto Data Inicial", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
        If Ordem_Prod_Serv <> 0 AndAlso Not String.IsNullOrEmpty(Tipo_Produto) Then
            Dim Produto = Ordem_Prod_Serv
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Tipo = Contexto.Set(Of Prod_Serv)().Where(Function(P) P.Ordem = Produto).Select(Function(P) P.Tipo).FirstOrDefault()
                If Tipo <> Tipo_Produto Then Throw New Campo_Incorreto("Tipo Produto", "O produto escolhido não é do tipo de produto escolhido.")
            End Using
        End If
    End Sub

    ''' <summary>Checks the choices and reads the products of the open consignments (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar_Consignacoes()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Lado = Entrada_Saida
            Dim Filial = Chave_Filtro(Detalhe_Filiais), Cli_For = Chave_Filtro(Detalhe_Cli_For), Produto = Ordem_Prod_Serv, Fabricante = Chave_Filtro(Detalhe_Fabricantes)
            Dim Classe = Chave_Filtro(Detalhe_Classes), Subclasse = Chave_Filtro(Detalhe_SubClasses), Grupo = Chave_Filtro(Detalhe_Grupos), Familia = Chave_Filtro(Detalhe_Familias)
            Dim P1 = Chave_Filtro(Detalhe_Pesquisa_1), P2 = Chave_Filtro(Detalhe_Pesquisa_2), P3 = Chave_Filtro(Detalhe_Pesquisa_3)
            Dim Tipo_Codigo = If(Tipo_Produto, "")
            Dim Tipos = Chaves_Consignacao(Lado).Select(Function(C) C.Split("|"c)(1)).Distinct().ToList()
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                             Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                             Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                             Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                             Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Pessoas = Group
                             From C In Pessoas.DefaultIfEmpty()
                             Where Not I.Linha_Excluida AndAlso Not M.Apagado AndAlso M.Ordem_Filial = Filial AndAlso Tipos.Contains(O.Tipo) AndAlso
                                   (Cli_For = 0 OrElse M.Ordem_Cli_For = Cli_For) AndAlso (Produto = 0 OrElse P.Ordem = Produto) AndAlso
                                   (Tipo_Codigo = "" OrElse P.Tipo = Tipo_Codigo) AndAlso (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                   (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                   (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                   (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                             Select M.Ordem_Cli_For, Codigo_Cli_For = C.Codigo, Nome_Cli_For = C.Nome, M.Sequencia, M.Data, M.Data_Acerto_Emprestimo, M.Entrada_Saida,
                                    Tipo_Da_Operacao = O.Tipo, Ordem_Prod_Serv = P.Ordem, I.Ordem_Cor, I.Ordem_Tamanho, I.Ordem_Edicao, I.Codigo, I.Nome,
                                    I.Nome_Cor, I.Nome_Tamanho, I.Nome_Edicao, I.Quantidade, I.Preco_Unitario).ToList()
                Dim Movimentos = Lidos.Select(Function(L) (L:=L, Tipo:=Tipo_Movimento(Lado, L.Entrada_Saida, L.Tipo_Da_Operacao))).ToList()
                Dim Consignados = Movimentos.Where(Function(X) X.Tipo = Tipos_Movimento_Consignacao.Consignacao).Select(
                    Function(X) New Linha_Consignacao_Relatorio With {
                        .Ordem_Cli_For = X.L.Ordem_Cli_For, .Ordem_Prod_Serv = X.L.Ordem_Prod_Serv, .Ordem_Cor = X.L.Ordem_Cor, .Ordem_Tamanho = X.L.Ordem_Tamanho,
                        .Ordem_Edicao = X.L.Ordem_Edicao, .Sequencia = X.L.Sequencia, .Data = X.L.Data, .Proximo_Acerto = X.L.Data_Acerto_Emprestimo,
                        .Cli_For = If(X.L.Codigo_Cli_For Is Nothing, "", X.L.Codigo_Cli_For & " - " & X.L.Nome_Cli_For), .Codigo = X.L.Codigo,
                        .Produto = X.L.Nome & String.Concat({X.L.Nome_Cor, X.L.Nome_Tamanho, X.L.Nome_Edicao}.Where(Function(N) Not String.IsNullOrEmpty(N)).Select(Function(N) " " & N)),
                        .Preco_Unitario = X.L.Preco_Unitario, .Enviado = X.L.Quantidade})
                Dim Acertos = Movimentos.Where(Function(X) X.Tipo = Tipos_Movimento_Consignacao.Devolucao OrElse X.Tipo = Tipos_Movimento_Consignacao.Venda).Select(
                    Function(X) (X.L.Ordem_Cli_For, X.L.Ordem_Prod_Serv, X.L.Ordem_Cor, X.L.Ordem_Tamanho, X.L.Ordem_Edicao, If(X.L.Data, Date.MaxValue), X.Tipo, X.L.Quantidade))
                Dim Inicio = Data_Inicial.Value.Date, Depois_Fim = Data_Final.Value.Date.AddDays(1), Seq = Sequencia, Por_Acerto = Trocar_Data
                Dim Abertas = Consignacoes_Abertas(Consignados, Acertos).Where(
                    Function(L)
                        Dim Data = If(Por_Acerto, L.Proximo_Acerto, L.Data)
                        Return Data.HasValue AndAlso Data.Value >= Inicio AndAlso Data.Value < Depois_Fim AndAlso (Seq = 0 OrElse L.Sequencia = Seq)
                    End Function)
                Select Case Ordem
                    Case Ordens.Sequencia : Abertas = Abertas.OrderBy(Function(L) L.Sequencia)
                    Case Ordens.Cli_For : Abertas = Abertas.OrderBy(Function(L) L.Cli_For).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia)
                    Case Else : Abertas = Abertas.OrderBy(Function(L) If(Por_Acerto, L.Proximo_Acerto, L.Data)).ThenBy(Function(L) L.Sequencia)
                End Select
                Lista = Abertas.ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Pesquisa_Concluida(Erro)
    End Sub

    ''' <summary>Prints the open consignments read in the layout chosen, with the totals sent, returned, sold and still consigned.</summary>
    Public Sub Abrir_Relatorios()
        Dim Entrada = Entrada_Saida = Enumerador.Tipos_Operacao.Entrada
        Dim Modelo As New Modelo_Relatorio("Consignações " & If(Entrada, "de Entrada", "de Saída") & " em Aberto - " & Ex_Enumeradores.Ler_Nome(Tipo_Layout))
        Select Case Tipo_Layout
            Case Tipo_Layout_Consignacao.Analitico
                Modelo.Campo_Grupo = "Consignacao"
                Modelo.Titulo_Grupo = "Consignação: "
                Modelo.Coluna("Codigo", "Código").Coluna("Produto", "Produto")
            Case Tipo_Layout_Consignacao.Sintetico
                Modelo.Coluna("Sequencia", "Sequência").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Proximo_Acerto", "Próximo Acerto", "dd/MM/yyyy").
                    Coluna("Cli_For", If(Entrada, "Fornecedor", "Cliente"))
            Case Else
                Modelo.Coluna("Codigo", "Código").Coluna("Produto", "Produto")
        End Select
        Modelo.Coluna("Enviado", If(Entrada, "Recebido", "Enviado"), "N3", True).Coluna("Devolvido", "Devolvido", "N3", True).
            Coluna("Vendido", If(Entrada, "Comprado", "Vendido"), "N3", True).Coluna("Saldo", "Saldo", "N3", True).Coluna("Valor_Saldo", "Valor do Saldo", "N2", True)
        Modelo.Paisagem = Tipo_Layout = Tipo_Layout_Consignacao.Sintetico
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Cabecalho.Add(New Campo_Relatorio(If(Trocar_Data, "Próximo acerto", "Período")) With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Modelo.Filtro("Filial", Detalhe_Filiais.Valor_Detalhe)
        Modelo.Filtro(If(Entrada, "Fornecedor", "Cliente"), Detalhe_Cli_For.Valor_Detalhe)
        If Sequencia <> 0 Then Modelo.Filtro("Sequência", Sequencia)
        If Not String.IsNullOrEmpty(Tipo_Produto) AndAlso Lista_Tipos_Produto.ContainsKey(Tipo_Produto) Then Modelo.Filtro("Tipo de Produto", Lista_Tipos_Produto(Tipo_Produto))
        Modelo.Filtro("Fabricante", Detalhe_Fabricantes.Valor_Detalhe)
        Modelo.Filtro("Classe", Detalhe_Classes.Valor_Detalhe)
        Modelo.Filtro("Subclasse", Detalhe_SubClasses.Valor_Detalhe)
        Modelo.Filtro("Grupo", Detalhe_Grupos.Valor_Detalhe)
        Modelo.Filtro("Família", Detalhe_Familias.Valor_Detalhe)
        Modelo.Filtro(Pesquisa1, Detalhe_Pesquisa_1.Valor_Detalhe)
        Modelo.Filtro(Pesquisa2, Detalhe_Pesquisa_2.Valor_Detalhe)
        Modelo.Filtro(Pesquisa3, Detalhe_Pesquisa_3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Montar_Layout(Lista, Tipo_Layout), Modelo)
    End Sub

End Class
