Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The products of a purchase quotation (Lista) and the product being entered (Linha): the
''' product's code is found by Pesquisa_Produto; Gravar writes the list as the quotation's products.
''' </summary>
Public Class Classe_Movimento_Cotacao_Compra_Prod_Serv
    Inherits S9Classe_Dados(Of View_Movimento_Cotacao_Compra_Prod_Serv)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The products of the list.</summary>
    Public ReadOnly Property Itens As IEnumerable(Of View_Movimento_Cotacao_Compra_Prod_Serv)
        Get
            If Lista Is Nothing Then Return Enumerable.Empty(Of View_Movimento_Cotacao_Compra_Prod_Serv)()
            Return Lista.Cast(Of View_Movimento_Cotacao_Compra_Prod_Serv)()
        End Get
    End Property

    ''' <summary>The product of the code typed (empty code: an empty result); a code of no product is refused.</summary>
    Public Function Pesquisa_Produto(Codigo As String) As Funcoes_Util_Dados.Retorno_Encontra_Produto
        Dim Retorno = Funcoes_Util_Dados.Encontra_Produto(Codigo)
        If Not Retorno.Existe AndAlso Not String.IsNullOrWhiteSpace(Codigo) Then Throw New Campo_Incorreto("Produto", "O produto '" & Codigo & "' não foi encontrado.")
        Return Retorno
    End Function

    ''' <summary>Reads the products of the quotation (none for 0) and starts a new line to enter.</summary>
    Public Sub Carregar(Ordem_Cotacao As Integer)
        Dim Linhas As New List(Of View_Movimento_Cotacao_Compra_Prod_Serv)
        If Ordem_Cotacao <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Linhas = Contexto.Set(Of View_Movimento_Cotacao_Compra_Prod_Serv)().Where(Function(P) P.Ordem_Cotacao = Ordem_Cotacao).OrderBy(Function(P) P.Ordem).ToList
            End Using
        End If
        Inicia_Lista_Nao_Editavel(Linhas)
        Nova_Linha()
    End Sub

    ''' <summary>Writes the list as the products of the quotation (those taken out are deleted).</summary>
    Public Sub Gravar(Ordem_Cotacao As Integer)
        For Each Item In Itens
            Item.Ordem_Cotacao = Ordem_Cotacao
        Next
        Classe_Movimento_Cotacao_Compra.Gravar_Linhas(Conexao, Caminho_ArqID, Itens.ToList, Function(P) P.Ordem_Cotacao = Ordem_Cotacao, Function(P) P.Ordem, Sub(P, O) P.Ordem = O)
    End Sub

    ''' <summary>Whether the list holds the product, colour and size of the item.</summary>
    Public Shared Function Contem(Itens As IEnumerable(Of View_Movimento_Cotacao_Compra_Prod_Serv), Item As View_Movimento_Cotacao_Compra_Prod_Serv) As Boolean
        Return Itens.Any(Function(I) I IsNot Item AndAlso I.Ordem_Prod_Serv = Item.Ordem_Prod_Serv AndAlso I.Ordem_Cor = Item.Ordem_Cor AndAlso I.Ordem_Tamanho = Item.Ordem_Tamanho)
    End Function

    ''' <summary>A product and a quantity above zero are required.</summary>
    Public Shared Sub Validar_Item(Item As View_Movimento_Cotacao_Compra_Prod_Serv)
        If Item Is Nothing OrElse Item.Ordem_Prod_Serv = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "Informe o produto.")
        If Item.Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade", "Informe a quantidade.")
    End Sub

End Class
