Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Launches in a movement the components of a composite product of the industry: for a quantity of the product,
''' each of its components (Prod_Serv_Composicao) becomes an item of the movement with the component's quantity for
''' that many units, priced by the movement's price table; each item is validated as one typed.
''' </summary>
Public Class Classe_Movimento_Lancar_Componentes_Industria

    Private ReadOnly _Controlador_Movimento As Classe_Movimento

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    ''' <summary>
    ''' Adds to the movement the components of the composite product found (Produto) for Quantidade units of it;
    ''' returns the items refused with why (empty when every component was added).
    ''' </summary>
    Public Async Function Carregar_Componentes_Produto_Composto(Produto As Funcoes_Util_Dados.Retorno_Encontra_Produto, Quantidade As Decimal) As Task(Of Dictionary(Of Movimento_Item, Exception))
        If Produto Is Nothing OrElse Not Produto.Existe Then Throw New Campo_Obrigatorio_Branco("Produto", "Informe o produto composto.")
        If Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade", "Informe a quantidade do produto composto.")

        Dim Ordem_Produto = Produto.Ordem
        Dim Ordem_Tabela_Preco = If(_Controlador_Movimento.Linha Is Nothing, 0, _Controlador_Movimento.Linha.Ordem_Tabela_Preco)
        Dim Lidos = Await Task.Run(Function() Ler_Componentes(Ordem_Produto, Ordem_Tabela_Preco))
        If Lidos Is Nothing Then Throw New Campo_Incorreto("Produto", "O produto informado não é um produto composto.")
        If Lidos.Count = 0 Then Throw New Campo_Incorreto("Produto", "O produto composto não tem componentes cadastrados.")

        Dim Controlador_Itens = _Controlador_Movimento.Controlador_Itens
        Dim Erros As New Dictionary(Of Movimento_Item, Exception)
        For Each Lido In Lidos
            Dim Item = Controlador_Itens.Instanciar_Linha()
            With Item.Linha_Banco_Dados
                .Ordem_Prod_Serv = Lido.Componente.Ordem
                .Codigo = Lido.Componente.Codigo
                .Nome = Lido.Componente.Nome
                .Tipo = Lido.Componente.Tipo
                .Qtde_Fracionada_Casas_Decimais = Lido.Componente.Qtde_Fracionada_Casas_Decimais
                .Preco_Fracionado_Casas_Decimais = Lido.Componente.Preco_Fracionado_Casas_Decimais
                If Lido.Preco.HasValue Then .Ordem_Tabela_Preco = Ordem_Tabela_Preco
            End With
            Item.Controlador_Movimento_Item = Controlador_Itens
            If Lido.Preco.HasValue Then Item.Preco_Unitario = Lido.Preco.Value
            Item.Quantidade = Lido.Quantidade * Quantidade
            Try
                Controlador_Itens.Validar_Item(Item)
                Controlador_Itens.Lista_Adiciona_Linha(Item)
            Catch ex As Exception
                Erros.Add(Item, ex)
            End Try
        Next
        _Controlador_Movimento.Calcula_Campos_Totalizadores(Nothing)
        _Controlador_Movimento.Movimento_Alterado = True
        Return Erros
    End Function

    Private Class Componente_Lido
        Public Property Componente As Prod_Serv
        Public Property Quantidade As Decimal
        Public Property Preco As Decimal?
    End Class

    ''' <summary>The components of the product with their price in the table (Nothing when the product is not composite).</summary>
    Private Shared Function Ler_Componentes(Ordem_Produto As Integer, Ordem_Tabela_Preco As Integer) As List(Of Componente_Lido)
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Composto = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) P.Ordem = Ordem_Produto).Select(Function(P) P.Ind_Produto_Composto).FirstOrDefault()
            If Not Composto Then Return Nothing
            Dim Lidos = (From C In Contexto.Set(Of Prod_Serv_Composicao)().AsNoTracking()
                         Join P In Contexto.Set(Of Prod_Serv)().AsNoTracking() On P.Ordem Equals C.Ordem_Prod_Serv_Componente
                         Where C.Ordem_Prod_Serv = Ordem_Produto
                         Order By C.Ordem
                         Select New With {.Componente = P, .Quantidade = C.Quantidade}).ToList()
            Dim Ordens = Lidos.Select(Function(L) L.Componente.Ordem).ToList()
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().
                            Where(Function(P) P.Ordem_Tabela_Preco = Ordem_Tabela_Preco AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).
                            ToList().GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
            Return Lidos.Select(Function(L) New Componente_Lido With {
                .Componente = L.Componente, .Quantidade = L.Quantidade,
                .Preco = If(Precos.ContainsKey(L.Componente.Ordem), CType(Precos(L.Componente.Ordem), Decimal?), Nothing)}).ToList()
        End Using
    End Function

End Class
