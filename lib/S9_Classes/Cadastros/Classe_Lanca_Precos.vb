Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The price of one product in one price table (the price entry screen): the table is chosen in Lista_Tabela_Preco,
''' the product by its code (Ordem_Prod_Serv, shown with its name by Detalhe_Produto); Acha1 reads the stored price of
''' that pair (a new row when there is none) and Gravar_Linha writes it.
''' </summary>
Public Class Classe_Lanca_Precos
    Inherits S9Classe_Dados(Of Prod_Serv_Precos)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    ''' <summary>The product chosen (by its code).</summary>
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The code of the product chosen (0 or blank: none).</summary>
    Public Property Ordem_Prod_Serv As Object
        Get
            Return Detalhe_Produto.Valor_Chave
        End Get
        Set(value As Object)
            If value Is Nothing OrElse Convert.ToString(value).Trim() = "" OrElse Convert.ToString(value).Trim() = "0" Then
                Detalhe_Produto.Inicializar()
            Else
                Detalhe_Produto.Valor_Chave = value
            End If
            Envia_Propriedade_Alterada("Ordem_Prod_Serv")
        End Set
    End Property

    ''' <summary>The price table chosen (also the Ordem_Tabela_Preco of a new row).</summary>
    Public Property Ordem_Tabela_Preco As Integer

    Public ReadOnly Property Lista_Tabela_Preco As List(Of Tabelas_Preco)

    ''' <summary>Reads the price tables again (by name) for the table list.</summary>
    Public Sub Remonta_Lista_Tabela_Preco()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            _Lista_Tabela_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
        End Using
        Envia_Propriedade_Alterada("Lista_Tabela_Preco")
    End Sub

    Private ReadOnly Property Ordem_Produto As Integer
        Get
            Return If(IsNumeric(Detalhe_Produto.Valor_Salvar), CInt(Detalhe_Produto.Valor_Salvar), 0)
        End Get
    End Property

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Tabela_Preco = Ordem_Tabela_Preco
    End Sub

    ''' <summary>
    ''' Reads the stored price of the product and table chosen; False (and a new row of that pair, price 0) when there
    ''' is none or either is missing.
    ''' </summary>
    Public Overloads Function Acha1() As Boolean
        Dim Tabela = If(Linha Is Nothing, Ordem_Tabela_Preco, Linha.Ordem_Tabela_Preco)
        Dim Produto = Ordem_Produto
        If Tabela <> 0 AndAlso Produto <> 0 AndAlso Acha1(Function(P) P.Ordem_Prod_Serv = Produto AndAlso P.Ordem_Tabela_Preco = Tabela, Nothing, True) Then Return True
        Ordem_Tabela_Preco = Tabela
        Nova_Linha()
        Linha.Ordem_Prod_Serv = Produto
        Return False
    End Function

    ''' <summary>Takes the product chosen in the product search and reads its price in the table chosen.</summary>
    Public Sub Preenche_Dados_Prod_Serv_Selecionado(Produto As Prod_Serv_Busca)
        Detalhe_Produto.Valor_Salvar = Produto.Ordem
        Envia_Propriedade_Alterada("Ordem_Prod_Serv")
        Acha1()
    End Sub

    ''' <summary>Checks that a table, a product and a price were given (Campo_Obrigatorio_Branco) and writes the price.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha.Ordem_Tabela_Preco = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela", "Informe a tabela de preço.")
        If Ordem_Produto = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "Informe o produto.")
        If Linha.Preco <= 0 Then Throw New Campo_Obrigatorio_Branco("Preço", "Informe o preço.")
        Linha.Ordem_Prod_Serv = Ordem_Produto
        MyBase.Gravar_Linha()
    End Sub

End Class
