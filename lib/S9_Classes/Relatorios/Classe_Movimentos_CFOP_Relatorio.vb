Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the items of the sales or of the entries (the kind of the screen: Entrada the entries, else the sales) of a
''' branch (required) in a period, totalled by CFOP, of the customer or supplier chosen (all when none). The period is
''' taken on the date of the note (Nota_Entrada for entries, Nota_Saida for sales) or on the movement's own date, the
''' day it was entered (Hoje, or Nota_Entrada "use the entry's date" for sales). Only the movements whose note is in the
''' situation chosen (Em_Aberto: no note; Fechada; Cancelada; Todas), whose financial side was effected (Paga) or not
''' (Em_Aberto), unless Nao_Considerar, and, unless the stock is Desconsiderar, whose stock was effected (the movement
''' records only that, not whether on invoicing or on delivery). Layouts: Amplo lists the items under each CFOP, Normal
''' one line per movement under each CFOP, Com_CFOP_Nota the same by the CFOP the item's note carries, Resumido one
''' line per CFOP. Pesquisar_Movimentos reads them (Lista; Pesquisa_Concluida follows); Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Movimentos_CFOP_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida(Ex As Exception)

    Private ReadOnly _Tipo_Movimento As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public Sub New(Tipo_Movimento As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento)
        _Tipo_Movimento = Tipo_Movimento
    End Sub

    ''' <summary>True for the report of entries, False for sales.</summary>
    Public ReadOnly Property Entradas As Boolean
        Get
            Return _Tipo_Movimento = Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    Public Property Considerar_Data_Entrada As String = "Hoje"
    Public Property Considerar_Data_Saida As String = "Hoje"
    Public Property Situacao_Estoque As String = "Desconsiderar"
    Public Property Situacao_Baixa As String = "Em_Aberto"
    Public Property Situacao_Nfes As String = "Fechada"
    Public Property Layout As String = "Amplo"

    ''' <summary>The lines read by the last search, as the layout prints them.</summary>
    Public Property Lista As New List(Of Linha_Movimentos_CFOP)

    Private Sub Validar()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Detalhe_Filial.Valor_Salvar Is Nothing Then
            Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        End If
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Inicial.Value.Date > Data_Final.Value.Date Then Throw New Campo_Incorreto("Data Inicial", "A data inicial não pode ser posterior à data final.")
    End Sub

    ''' <summary>The period is taken on the date of the note.</summary>
    Private ReadOnly Property Data_Da_Nota As Boolean
        Get
            Return If(Entradas, Considerar_Data_Entrada = "Nota_Entrada", Considerar_Data_Saida = "Nota_Saida")
        End Get
    End Property

    ''' <summary>The items of the situations chosen whose date (Data: the note's or the movement's) is in the period.</summary>
    Public Function Escolher(Itens As IEnumerable(Of Linha_Movimentos_CFOP)) As List(Of Linha_Movimentos_CFOP)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Nota = Data_Da_Nota, Notas = If(Situacao_Nfes, "Fechada"), Baixa = If(Situacao_Baixa, "Em_Aberto")
        Dim Estoque = Not String.IsNullOrEmpty(Situacao_Estoque) AndAlso Situacao_Estoque <> "Desconsiderar"
        Dim Escolhidos As New List(Of Linha_Movimentos_CFOP)
        For Each Item In Itens
            Item.Data = If(Nota, Item.Data_Nota, Item.Data_Movimento)
            If Not Item.Data.HasValue OrElse Item.Data.Value < Inicio OrElse Item.Data.Value >= Fim Then Continue For
            If Notas <> "Todas" AndAlso Item.Situacao_Nota <> Notas Then Continue For
            If Baixa <> "Nao_Considerar" AndAlso Item.Financeiro_Efetivado <> (Baixa = "Paga") Then Continue For
            If Estoque AndAlso Not Item.Estoque_Efetivado Then Continue For
            Escolhidos.Add(Item)
        Next
        Return Escolhidos
    End Function

    ''' <summary>
    ''' The items as the layout prints them, by CFOP (the note's with Com_CFOP_Nota, when the item's note carries one):
    ''' each item (Amplo), one line per movement (Normal, Com_CFOP_Nota) or one per CFOP (Resumido), quantities and
    ''' values summed; by CFOP, then date and number.
    ''' </summary>
    Public Function Totalizar(Itens As IEnumerable(Of Linha_Movimentos_CFOP)) As List(Of Linha_Movimentos_CFOP)
        Dim Da_Nota = Layout = "Com_CFOP_Nota"
        Dim Linhas = Itens.Select(Function(I)
                                      If Da_Nota AndAlso Not String.IsNullOrEmpty(I.CFOP_Nota) Then
                                          I.CFOP = I.CFOP_Nota
                                          I.Nome_CFOP = I.Nome_CFOP_Nota
                                      End If
                                      Return I
                                  End Function).
            OrderBy(Function(I) I.CFOP).ThenBy(Function(I) I.Data).ThenBy(Function(I) I.Sequencia).ToList()
        Select Case Layout
            Case "Resumido"
                Return Linhas.GroupBy(Function(I) I.CFOP).
                    Select(Function(G) New Linha_Movimentos_CFOP With {.CFOP = G.Key, .Nome_CFOP = G.First().Nome_CFOP,
                                                                       .Quantidade = G.Sum(Function(I) I.Quantidade), .Valor = G.Sum(Function(I) I.Valor)}).ToList()
            Case "Normal", "Com_CFOP_Nota"
                Return Linhas.GroupBy(Function(I) New With {Key I.CFOP, Key I.Ordem_Movimento}).
                    Select(Function(G) New Linha_Movimentos_CFOP With {.CFOP = G.Key.CFOP, .Nome_CFOP = G.First().Nome_CFOP, .Ordem_Movimento = G.Key.Ordem_Movimento,
                                                                       .Sequencia = G.First().Sequencia, .Data = G.First().Data, .Cli_For = G.First().Cli_For,
                                                                       .Quantidade = G.Sum(Function(I) I.Quantidade), .Valor = G.Sum(Function(I) I.Valor)}).ToList()
            Case Else
                Return Linhas
        End Select
    End Function

    ''' <summary>
    ''' The items (not deleted) of the movements of the kind, branch and customer or supplier chosen, dated in the period
    ''' or with a note issued in it, with their CFOP (product's, else service's), the CFOP of their note, the movement's
    ''' note (the first not cancelled, else the first) and its stock and financial situations.
    ''' </summary>
    Private Function Ler() As List(Of Linha_Movimentos_CFOP)
        Dim Tipo As String = If(Entradas, "E", "S")
        Dim Filial = Chave_Filtro(Detalhe_Filial), Pessoa = Chave_Filtro(Detalhe_Cli_For)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Documentos = Contexto.Set(Of Movimento_Documentos_Fiscais)().AsNoTracking()
            Dim Com_Nota_No_Periodo = Documentos.Where(Function(D) D.Data_Emissao >= Inicio AndAlso D.Data_Emissao < Fim).Select(Function(D) D.Ordem_Movimento)
            Dim Lidos = (From M In Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking())
                         Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                         Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Pessoas = Group
                         From C In Pessoas.DefaultIfEmpty()
                         Where M.Entrada_Saida = Tipo AndAlso M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso
                               Not I.Linha_Excluida AndAlso (Pessoa = 0 OrElse M.Ordem_Cli_For = Pessoa) AndAlso
                               ((M.Data >= Inicio AndAlso M.Data < Fim) OrElse Com_Nota_No_Periodo.Contains(M.Ordem))
                         Select M.Ordem, M.Sequencia, M.Data, M.Efetivado_Estoque, M.Desefetivado_Estoque, M.Efetivado_Financeiro, Nome = C.Nome,
                                I.Codigo, Produto = I.Nome, I.Quantidade, I.Preco_Total_Com_Desconto,
                                I.Ordem_CFOP_Prod_NF, I.Ordem_CFOP_Serv_NF, I.CFOP_NF).ToList()
            Dim Ordens = Lidos.Select(Function(L) L.Ordem).Distinct().ToList()
            Dim Notas = Documentos.Where(Function(D) Ordens.Contains(D.Ordem_Movimento)).ToList().
                GroupBy(Function(D) D.Ordem_Movimento).
                ToDictionary(Function(G) G.Key, Function(G) If(G.FirstOrDefault(Function(D) Not D.Documento_Cancelado), G.First()))
            Dim CFOPs = Contexto.Set(Of CFOP)().AsNoTracking().ToList()
            Dim Nomes_CFOP = CFOPs.GroupBy(Function(F) F.Codigo).ToDictionary(Function(G) G.Key, Function(G) G.First().Nome)
            ' The items keep their CFOP by its key (Ordem_CFOP_Prod_NF, else Ordem_CFOP_Serv_NF), as the tax class gives it;
            ' one with no key (an entry imported from an XML note) by its code only (CFOP_NF).
            Dim Por_Ordem = CFOPs.ToDictionary(Function(F) F.Ordem)
            Return Lidos.Select(Function(L)
                                    Dim Nota As Movimento_Documentos_Fiscais = Nothing
                                    Notas.TryGetValue(L.Ordem, Nota)
                                    Dim Do_Item As CFOP = Nothing
                                    If Not Por_Ordem.TryGetValue(L.Ordem_CFOP_Prod_NF, Do_Item) Then Por_Ordem.TryGetValue(L.Ordem_CFOP_Serv_NF, Do_Item)
                                    Dim Nome_Nota = If(L.CFOP_NF IsNot Nothing AndAlso Nomes_CFOP.ContainsKey(L.CFOP_NF), Nomes_CFOP(L.CFOP_NF), "")
                                    Return New Linha_Movimentos_CFOP With {
                                        .Ordem_Movimento = L.Ordem, .Sequencia = L.Sequencia, .Data_Movimento = L.Data, .Cli_For = L.Nome,
                                        .Codigo = L.Codigo, .Produto = L.Produto, .Quantidade = L.Quantidade, .Valor = L.Preco_Total_Com_Desconto,
                                        .CFOP = If(Do_Item Is Nothing, If(L.CFOP_NF, ""), Do_Item.Codigo), .Nome_CFOP = If(Do_Item Is Nothing, Nome_Nota, Do_Item.Nome),
                                        .CFOP_Nota = L.CFOP_NF, .Nome_CFOP_Nota = Nome_Nota,
                                        .Data_Nota = If(Nota Is Nothing, Nothing, Nota.Data_Emissao),
                                        .Situacao_Nota = If(Nota Is Nothing, "Em_Aberto", If(Nota.Documento_Cancelado, "Cancelada", "Fechada")),
                                        .Estoque_Efetivado = L.Efetivado_Estoque.GetValueOrDefault() AndAlso Not L.Desefetivado_Estoque,
                                        .Financeiro_Efetivado = L.Efetivado_Financeiro}
                                End Function).ToList()
        End Using
    End Function

    ''' <summary>Checks the filters and reads the lines (Lista); Pesquisa_Concluida follows, with the error of the reading, which is thrown.</summary>
    Public Sub Pesquisar_Movimentos()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Lista = Totalizar(Escolher(Ler()))
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Pesquisa_Concluida(Erro)
        If Erro IsNot Nothing Then Throw Erro
    End Sub

    ''' <summary>Prints the lines read, grouped by CFOP with their totals.</summary>
    Public Sub Abrir_Relatorios()
        Dim Modelo As New Modelo_Relatorio(If(Entradas, "Relatório de Entradas por CFOP", "Relatório de Saídas por CFOP"))
        Dim Pessoa = If(Entradas, "Fornecedor", "Cliente")
        Select Case Layout
            Case "Resumido"
                Modelo.Coluna("CFOP", "CFOP").Coluna("Nome_CFOP", "Descrição")
            Case "Normal", "Com_CFOP_Nota"
                Modelo.Campo_Grupo = "CFOP+Nome_CFOP"
                Modelo.Titulo_Grupo = "CFOP: "
                Modelo.Coluna("Sequencia", "Sequência").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cli_For", Pessoa)
            Case Else
                Modelo.Campo_Grupo = "CFOP+Nome_CFOP"
                Modelo.Titulo_Grupo = "CFOP: "
                Modelo.Coluna("Sequencia", "Sequência").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cli_For", Pessoa).
                    Coluna("Codigo", "Código").Coluna("Produto", "Produto/Serviço")
                Modelo.Paisagem = True
        End Select
        Modelo.Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Valor", "Valor", "N2", True)
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro(Pessoa, Detalhe_Cli_For.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
