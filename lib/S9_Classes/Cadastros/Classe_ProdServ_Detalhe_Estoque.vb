Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The stock detail of a product: Pesquisar lists, per branch and colour, size and edition, the stock the effected
''' movements leave (Classe_ProdServ_Estoque); the button columns list, for one such line, the movements not yet
''' effected of a kind of operation (Pesquisar_Movimento, Pesquisar_Encomendas) and the loans with what is still out
''' (Pesquisar_Consignacoes).
''' </summary>
Public Class Classe_ProdServ_Detalhe_Estoque
    Inherits S9Classe_Dados(Of Retorno_Busca)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Private _Controlador_Permissoes As Classe_ProdServ_Detalhe_Estoque_Permissoes

    ''' <summary>Which columns of the detail the user may see (read on first use).</summary>
    Public ReadOnly Property Controlador_Permissoes As Classe_ProdServ_Detalhe_Estoque_Permissoes
        Get
            If _Controlador_Permissoes Is Nothing Then _Controlador_Permissoes = New Classe_ProdServ_Detalhe_Estoque_Permissoes(Ambiente.Usuario_Atual.Instancia.Ordem)
            Return _Controlador_Permissoes
        End Get
    End Property

    ''' <summary>The movements listed by Pesquisar_Movimento.</summary>
    Public Property Controlador_Movimentos As List(Of Linha_Movimento)
    ''' <summary>The orders listed by Pesquisar_Encomendas.</summary>
    Public Property Controlador_Movimento_Encomendas As List(Of Linha_Movimento)
    ''' <summary>The loans listed by Pesquisar_Consignacoes.</summary>
    Public Property Lista_Consignacoes As List(Of Linha_Movimento)

    ''' <summary>Lists the product's stock per branch, colour, size and edition, in quantities of Casas_Decimais places.</summary>
    Public Overloads Sub Pesquisar(Ordem_Prod_Serv As Integer, Casas_Decimais As Integer)
        Dim Linhas As List(Of Retorno_Busca)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Lista_Filiais = Contexto.Set(Of Filiais)().AsNoTracking().ToList()
            Linhas = Saldos(Movimentacoes_Efetivadas(Contexto, Ordem_Prod_Serv, 0), Lista_Filiais.Select(Function(F) F.Ordem), Ordem_Prod_Serv, Casas_Decimais)
            For Each Item In Linhas
                Dim Ordem_Filial = Item.Ordem_Filial, Ordem_Cor = Item.Ordem_Cor, Ordem_Tamanho = Item.Ordem_Tamanho
                Dim Filial = Lista_Filiais.FirstOrDefault(Function(F) F.Ordem = Ordem_Filial)
                If Filial IsNot Nothing Then
                    Item.Codigo_Filial = Filial.Codigo
                    Item.Nome_Filial = Filial.Nome
                End If
                If Ordem_Cor <> 0 Then Item.Codigo_Cor = Contexto.Set(Of Cores)().Where(Function(C) C.Ordem = Ordem_Cor).Select(Function(C) C.Codigo).FirstOrDefault()
                If Ordem_Tamanho <> 0 Then Item.Codigo_Tamanho = Contexto.Set(Of Tamanhos)().Where(Function(T) T.Ordem = Ordem_Tamanho).Select(Function(T) T.Codigo).FirstOrDefault()
            Next
        End Using
        Executa_Pesquisa(Linhas.AsQueryable(), 1)
    End Sub

    ''' <summary>The product's items counted in the stock (effected, not deleted) as movements of the stock, of the branch (0: any).</summary>
    Friend Shared Function Movimentacoes_Efetivadas(Contexto As S9DbContext, Ordem_Prod_Serv As Integer, Ordem_Filial As Integer) As List(Of Movimentacao)
        Dim Itens = Itens_Do_Produto(Contexto, Ordem_Prod_Serv, Ordem_Filial).Where(Function(I) I.Item.Estoque_Efetivado <> 0).ToList()
        Return Itens.Select(Function(I) New Movimentacao With {.Ordem_Filial = I.Movimento.Ordem_Filial, .Entrada_Saida = I.Movimento.Entrada_Saida,
                                                               .Ordem_Cor = I.Item.Ordem_Cor, .Ordem_Tamanho = I.Item.Ordem_Tamanho, .Ordem_Edicao = I.Item.Ordem_Edicao,
                                                               .Quantidade = I.Item.Estoque_Efetivado}).ToList()
    End Function

    ''' <summary>
    ''' The stock of each branch (every branch of Filiais, none left out) and of each colour, size and edition moved in
    ''' it: entries ("E") add, exits subtract, rounded to Casas_Decimais places.
    ''' </summary>
    Public Shared Function Saldos(Movimentacoes As IEnumerable(Of Movimentacao), Filiais As IEnumerable(Of Integer), Ordem_Prod_Serv As Integer, Casas_Decimais As Integer) As List(Of Retorno_Busca)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Linhas = Movimentacoes.GroupBy(Function(M) New With {Key M.Ordem_Filial, Key M.Ordem_Cor, Key M.Ordem_Tamanho, Key M.Ordem_Edicao}).
            Select(Function(G) New Retorno_Busca With {.Ordem_Filial = G.Key.Ordem_Filial, .Ordem_Prod_Serv = Ordem_Prod_Serv, .Ordem_Cor = G.Key.Ordem_Cor,
                                                       .Ordem_Tamanho = G.Key.Ordem_Tamanho, .Ordem_Edicao = G.Key.Ordem_Edicao,
                                                       .Estoque_Atual = Math.Round(G.Sum(Function(M) If(M.Entrada_Saida = Entrada, M.Quantidade, -M.Quantidade)), Math.Max(Casas_Decimais, 0))}).ToList()
        For Each Filial In Filiais
            If Not Linhas.Any(Function(L) L.Ordem_Filial = Filial) Then Linhas.Add(New Retorno_Busca With {.Ordem_Filial = Filial, .Ordem_Prod_Serv = Ordem_Prod_Serv})
        Next
        Return Linhas.OrderBy(Function(L) L.Ordem_Filial).ThenBy(Function(L) L.Ordem_Cor).ThenBy(Function(L) L.Ordem_Tamanho).ThenBy(Function(L) L.Ordem_Edicao).ToList()
    End Function

    ''' <summary>
    ''' Lists in Controlador_Movimentos the items of the product (colour, size, edition) in the branch's movements whose
    ''' stock is not effected yet, of the operations of kind Operacao_Codigo; Expedicao: of any exit operation (awaiting
    ''' dispatch). Purchase and sales orders: those typed or confirmed and not received or delivered (not undone by the movement their goods went by).
    ''' </summary>
    Public Sub Pesquisar_Movimento(Ordem_Filial As Integer, Operacao_Codigo As String, Ordem_Prod_Serv As Integer, Ordem_Cor As Integer, Ordem_Tamanho As Integer, Ordem_Edicao As Integer, Expedicao As Boolean)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Pedido = {Enumerador.Operacao_Entrada.Pedido_Compra, Enumerador.Operacao_Saida.Pedido_Venda}.Any(Function(T) Operacao_Codigo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(T)))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Controlador_Movimentos = Linhas_Movimento(Contexto, Itens_Do_Produto(Contexto, Ordem_Prod_Serv, Ordem_Filial).
                Where(Function(I) If(Pedido, Not I.Movimento.Desefetivado_Estoque, I.Item.Estoque_Efetivado = 0) AndAlso I.Item.Ordem_Cor = Ordem_Cor AndAlso I.Item.Ordem_Tamanho = Ordem_Tamanho AndAlso I.Item.Ordem_Edicao = Ordem_Edicao AndAlso
                                  If(Expedicao, I.Movimento.Entrada_Saida = Saida, I.Tipo_Operacao = Operacao_Codigo)))
        End Using
    End Sub

    ''' <summary>Lists in Controlador_Movimento_Encomendas the branch's orders of the product (colour, size) not delivered yet.</summary>
    Public Sub Pesquisar_Encomendas(Ordem_Filial As Integer, Ordem_Prod_Serv As Integer, Ordem_Cor As Integer, Ordem_Tamanho As Integer)
        Dim Encomenda = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Pedido_Venda))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Controlador_Movimento_Encomendas = Linhas_Movimento(Contexto, Itens_Do_Produto(Contexto, Ordem_Prod_Serv, Ordem_Filial).
                Where(Function(I) I.Item.Estoque_Efetivado = 0 AndAlso I.Item.Ordem_Cor = Ordem_Cor AndAlso I.Item.Ordem_Tamanho = Ordem_Tamanho AndAlso I.Tipo_Operacao = Encomenda))
        End Using
    End Sub

    ''' <summary>
    ''' Lists in Lista_Consignacoes the branch's loans of the product (colour, size, edition): received (Compras) or
    ''' lent (Vendas), with what is still out (Saldo_Quantidade) and whether they are open.
    ''' </summary>
    Public Sub Pesquisar_Consignacoes(Ordem_Filial As Integer, Tipo As Enumerador.Tipos_Operacao, Ordem_Prod_Serv As Integer, Ordem_Cor As Integer, Ordem_Tamanho As Integer, Ordem_Edicao As Integer)
        Dim Entrada = Tipo = Enumerador.Tipos_Operacao.Compras
        Dim Lado = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(If(Entrada, Enumerador.Tipos_Operacao.Entrada, Enumerador.Tipos_Operacao.Saida)))
        Dim Consignado = CStr(If(Entrada, JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Consignado), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Consignado)))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Lista_Consignacoes = Linhas_Movimento(Contexto, Itens_Do_Produto(Contexto, Ordem_Prod_Serv, Ordem_Filial).
                Where(Function(I) I.Movimento.Entrada_Saida = Lado AndAlso I.Tipo_Operacao = Consignado AndAlso I.Item.Ordem_Cor = Ordem_Cor AndAlso
                                  I.Item.Ordem_Tamanho = Ordem_Tamanho AndAlso I.Item.Ordem_Edicao = Ordem_Edicao))
        End Using
    End Sub

    ''' <summary>The items of the product (not deleted) with their movement and the kind of its operation, of the branch (0: any).</summary>
    Private Shared Function Itens_Do_Produto(Contexto As S9DbContext, Ordem_Prod_Serv As Integer, Ordem_Filial As Integer) As IQueryable(Of Item_Movimento)
        Return From I In Contexto.Set(Of View_Movimento_Prod_Serv)()
               Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
               Group Join P In Contexto.Set(Of View_Movimento_Pesquisa)() On P.Ordem_Movimento Equals M.Ordem Into Pesquisas = Group
               From P In Pesquisas.DefaultIfEmpty()
               Group Join O In Contexto.Set(Of Operacoes)() On O.Ordem Equals P.Ordem_Operacao Into Operacoes = Group
               From O In Operacoes.DefaultIfEmpty()
               Where I.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso Not I.Linha_Excluida AndAlso (Ordem_Filial = 0 OrElse M.Ordem_Filial = Ordem_Filial)
               Select New Item_Movimento With {.Item = I, .Movimento = M, .Tipo_Operacao = O.Tipo}
    End Function

    Private Shared Function Linhas_Movimento(Contexto As S9DbContext, Itens As IQueryable(Of Item_Movimento)) As List(Of Linha_Movimento)
        Dim Lidos = Itens.OrderByDescending(Function(I) I.Movimento.Data).ToList()
        Dim Lista_Filiais = Contexto.Set(Of Filiais)().AsNoTracking().ToList()
        Dim Ordens = Lidos.Select(Function(I) I.Movimento.Ordem_Cli_For).Distinct().ToList()
        Dim Pessoas = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
        Return Lidos.Select(Function(I) New Linha_Movimento With {
            .Ordem_Movimento = I.Movimento.Ordem, .Codigo = I.Movimento.Sequencia.ToString(), .Sequencia = I.Movimento.Sequencia,
            .Data_Emprestimo = I.Movimento.Data, .Quantidade = I.Item.Quantidade, .Saldo_Quantidade = I.Item.Saldo, .Observacao = I.Item.Observacao,
            .Situacao = If(I.Item.Saldo > 0, "Aberto", "Fechado"),
            .Filial = Lista_Filiais.FirstOrDefault(Function(F) F.Ordem = I.Movimento.Ordem_Filial),
            .Cliente = New Pessoa With {.Nome_Razao = Pessoas.Where(Function(C) C.Ordem = I.Movimento.Ordem_Cli_For).Select(Function(C) C.Nome).FirstOrDefault()}}).ToList()
    End Function

    Private Class Item_Movimento
        Public Property Item As View_Movimento_Prod_Serv
        Public Property Movimento As Movimento
        Public Property Tipo_Operacao As String
    End Class

    ''' <summary>A movement of the product counted in the stock (branch, entry "E" or exit, colour, size, edition, quantity).</summary>
    Public Class Movimentacao
        Public Property Ordem_Filial As Integer
        Public Property Entrada_Saida As String
        Public Property Ordem_Cor As Integer
        Public Property Ordem_Tamanho As Integer
        Public Property Ordem_Edicao As Integer
        Public Property Quantidade As Decimal
    End Class

    ''' <summary>A line of the stock detail: the stock of a branch in a colour, size and edition of the product.</summary>
    Public Class Retorno_Busca
        Public Property Ordem_Filial As Integer
        Public Property Codigo_Filial As String
        Public Property Nome_Filial As String
        Public Property Ordem_Prod_Serv As Integer
        Public Property Ordem_Cor As Integer
        Public Property Codigo_Cor As String
        Public Property Ordem_Tamanho As Integer
        Public Property Codigo_Tamanho As String
        Public Property Ordem_Edicao As Integer
        Public Property Estoque_Atual As Decimal
    End Class

    ''' <summary>The customer or supplier of a listed movement.</summary>
    Public Class Pessoa
        Public Property Nome_Razao As String
    End Class

    ''' <summary>A movement listed by a button of the detail: its branch, person, sequence, date, quantity and what is still out.</summary>
    Public Class Linha_Movimento
        Public Property Ordem_Movimento As Integer
        Public Property Filial As Filiais
        Public Property Cliente As Pessoa
        Public Property Sequencia As Integer
        Public Property Codigo As String
        Public Property Data_Emprestimo As Date?
        Public Property Quantidade As Decimal
        Public Property Saldo_Quantidade As Decimal
        Public Property Situacao As String
        Public Property Observacao As String
    End Class

End Class
