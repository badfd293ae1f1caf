Imports System.IO
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The order form to a supplier: the items of the open purchase orders (entries of an operation of the purchase order
''' kind, neither received nor cancelled) of the supplier chosen (required), in the branch chosen (all when none), under
''' each order, with the quantity ordered, what is still to receive and the unit cost. With Trocar_Codigo the code printed
''' is the one the product keeps for the supplier (Codigo_Troca: Cod_Fornec1 to 6; the product's own code when empty);
''' with Atualizar the unit cost is the one of the product's last purchase received from that supplier (the order's price
''' when there is none). The text of Texto_RTF (or of the text file saved or opened) heads the form.
''' </summary>
Public Class Classe_Pedido_Fornecedor_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Origem_Filial As List(Of Filiais)
    ''' <summary>The branches to choose from, by name (read on first use).</summary>
    Public ReadOnly Property Origem_Filial As List(Of Filiais)
        Get
            If _Origem_Filial Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Origem_Filial = Contexto.Set(Of Filiais)().AsNoTracking().OrderBy(Function(F) F.Nome).ToList()
                End Using
            End If
            Return _Origem_Filial
        End Get
    End Property

    ''' <summary>The supplier codes a product keeps, to print instead of its own code.</summary>
    Public ReadOnly Property Origem_Produto As List(Of Codigo_Fornecedor_Pedido) =
        Enumerable.Range(1, 6).Select(Function(N) New Codigo_Fornecedor_Pedido With {.Numero = N, .Nome_Tipo = "Código do Fornecedor " & N}).ToList()

    Private _Trocar_Codigo As Boolean = True
    ''' <summary>The supplier's code chosen (Codigo_Troca) is printed instead of the product's code.</summary>
    Public Property Trocar_Codigo As Boolean
        Get
            Return _Trocar_Codigo
        End Get
        Set(value As Boolean)
            SetProperty(_Trocar_Codigo, value)
        End Set
    End Property

    Private _Codigo_Troca As Codigo_Fornecedor_Pedido
    Public Property Codigo_Troca As Codigo_Fornecedor_Pedido
        Get
            Return _Codigo_Troca
        End Get
        Set(value As Codigo_Fornecedor_Pedido)
            SetProperty(_Codigo_Troca, value)
        End Set
    End Property

    Private _Atualizar As Boolean
    ''' <summary>The unit cost is the one of the product's last purchase received from the supplier.</summary>
    Public Property Atualizar As Boolean
        Get
            Return _Atualizar
        End Get
        Set(value As Boolean)
            SetProperty(_Atualizar, value)
        End Set
    End Property

    Private _Texto_RTF As String
    ''' <summary>The text (RTF) that heads the order form.</summary>
    Public Property Texto_RTF As String
        Get
            Return _Texto_RTF
        End Get
        Set(value As String)
            SetProperty(_Texto_RTF, value)
        End Set
    End Property

    ''' <summary>The items read by the last search, by order and line.</summary>
    Public Property Lista As New List(Of Linha_Pedido_Fornecedor)


    ''' <summary>The code of the product that is printed: the supplier's code chosen (1 to 6) when it has one, else its own.</summary>
    Public Shared Function Codigo_Impresso(Codigo As String, Codigos_Fornecedor As String(), Numero As Integer) As String
        If Numero < 1 OrElse Numero > Codigos_Fornecedor.Length OrElse String.IsNullOrWhiteSpace(Codigos_Fornecedor(Numero - 1)) Then Return Codigo
        Return Codigos_Fornecedor(Numero - 1).Trim()
    End Function

    ''' <summary>
    ''' Reads the items of the supplier's open purchase orders (Lista), the supplier being required; Pesquisa_Concluida
    ''' follows (with the error, if any).
    ''' </summary>
    Public Sub Pesquisar_Pedido_Fornecedor()
        Dim Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
        If Fornecedor = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor", "O campo 'Fornecedor' deve ser preenchido.")
        Dim Erro As Exception = Nothing
        Try
            Dim Filial = Chave_Filtro(Detalhe_Filial)
            Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
            Dim Tipos_Pedido = {Enumerador.Operacao_Entrada.Pedido_de_Compra, Enumerador.Operacao_Entrada.Pedido_Compra}.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToList()
            Dim Numero = If(Trocar_Codigo AndAlso Codigo_Troca IsNot Nothing, Codigo_Troca.Numero, 0)
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                             Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                             Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                             Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                             Where M.Entrada_Saida = Entrada AndAlso Tipos_Pedido.Contains(O.Tipo) AndAlso Not M.Apagado AndAlso
                                   Not V.Desefetivado AndAlso Not I.Linha_Excluida AndAlso
                                   M.Ordem_Cli_For = Fornecedor AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial)
                             Order By M.Sequencia, I.Numero_Linha
                             Select M.Sequencia, M.Data, Ordem_Prod_Serv = P.Ordem, I.Codigo, I.Nome, I.Quantidade, I.Preco_Unitario,
                                    P.Cod_Fornec1, P.Cod_Fornec2, P.Cod_Fornec3, P.Cod_Fornec4, P.Cod_Fornec5, P.Cod_Fornec6).ToList()
                Dim Ultimos As New Dictionary(Of Integer, Decimal)
                If Atualizar AndAlso Lidos.Count > 0 Then
                    Dim Produtos = Lidos.Select(Function(L) CType(L.Ordem_Prod_Serv, Integer?)).Distinct().ToList()
                    Dim Compras = (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                                   Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                                   Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                                   Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                                   Where M.Entrada_Saida = Entrada AndAlso Not Tipos_Pedido.Contains(O.Tipo) AndAlso Not M.Apagado AndAlso
                                         V.Estoque_Efetivado AndAlso Not V.Desefetivado AndAlso Not I.Linha_Excluida AndAlso
                                         M.Ordem_Cli_For = Fornecedor AndAlso Produtos.Contains(I.Ordem_Prod_Serv)
                                   Select I.Ordem_Prod_Serv, M.Data, M.Ordem, I.Preco_Unitario).ToList()
                    For Each Compra In Compras.GroupBy(Function(C) C.Ordem_Prod_Serv.Value)
                        Ultimos(Compra.Key) = Compra.OrderByDescending(Function(C) C.Data).ThenByDescending(Function(C) C.Ordem).First().Preco_Unitario
                    Next
                End If
                Lista = Lidos.Select(Function(L)
                                         Dim Custo = If(Ultimos.ContainsKey(L.Ordem_Prod_Serv), Ultimos(L.Ordem_Prod_Serv), L.Preco_Unitario)
                                         Return New Linha_Pedido_Fornecedor With {
                                             .Pedido = L.Sequencia & If(L.Data.HasValue, " de " & L.Data.Value.ToString("dd/MM/yyyy"), ""),
                                             .Codigo = Codigo_Impresso(L.Codigo, {L.Cod_Fornec1, L.Cod_Fornec2, L.Cod_Fornec3, L.Cod_Fornec4, L.Cod_Fornec5, L.Cod_Fornec6}, Numero),
                                             .Produto = L.Nome, .Quantidade = L.Quantidade, .Saldo = L.Quantidade, .Custo_Unitario = Custo, .Total = L.Quantidade * Custo}
                                     End Function).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>
    ''' Prints the items read under each order, headed by the text of Texto_RTF (or, when it is empty, of the text file
    ''' Caminho_Arquivo names).
    ''' </summary>
    Public Sub Abrir_Relatorio(Caminho_Arquivo As String)
        Dim Texto = Texto_RTF
        If String.IsNullOrEmpty(Texto) AndAlso Not String.IsNullOrEmpty(Caminho_Arquivo) AndAlso File.Exists(Caminho_Arquivo) Then Texto = File.ReadAllText(Caminho_Arquivo)
        If Not String.IsNullOrEmpty(Texto) AndAlso Texto.TrimStart().StartsWith("{\rtf") Then Texto = Relatorio.ConvertRtfToText(Texto)
        Dim Modelo As New Modelo_Relatorio("Pedido ao Fornecedor") With {.Campo_Grupo = "Pedido", .Titulo_Grupo = "Pedido: "}
        Modelo.Coluna("Codigo", "Código").Coluna("Produto", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Saldo", "A Receber", "N3", True).
            Coluna("Custo_Unitario", "Custo Unitário", "N2").Coluna("Total", "Total", "N2", True)
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Not String.IsNullOrWhiteSpace(Texto) Then Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Texto})
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
