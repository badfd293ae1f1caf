Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The locations of a product (location tab of the product register): one row per branch (View_Prod_Serv_Localizacoes
''' of Ordem_Prod_Serv) with the location the product is kept in there. Detalhe_Filial and Detalhe_Localizacao are the
''' code fields of the row edited; a branch already holding a row of the product is edited, not added twice.
''' </summary>
Public Class Classe_ProdServ_Localizacoes
    Inherits S9Classe_Dados(Of View_Prod_Serv_Localizacoes)

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        AddHandler Detalhe_Filial.Valor_SalvarChanged, Sub() If Linha IsNot Nothing Then Linha.Ordem_Filial = Ordem_Detalhe(Detalhe_Filial)
        AddHandler Detalhe_Localizacao.Valor_SalvarChanged, Sub() If Linha IsNot Nothing Then Linha.Ordem_Localizacao = Ordem_Detalhe(Detalhe_Localizacao)
        Nova_Linha()
    End Sub

    ''' <summary>The product whose locations these are.</summary>
    Public Property Ordem_Prod_Serv As Integer

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Detalhe_Localizacao As New Detalhes_Sub_Tabela(Of Localizacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private Shared Function Ordem_Detalhe(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(IsNumeric(Detalhe.Valor_Salvar), CInt(Detalhe.Valor_Salvar), 0)
    End Function

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of View_Prod_Serv_Localizacoes)().Where(Function(L) L.Ordem_Prod_Serv = Ordem).OrderBy(Function(L) L.Ordem_Filial)
    End Function

    ''' <summary>A new row of the product, with empty code fields.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Prod_Serv = Ordem_Prod_Serv
        Detalhe_Filial.Inicializar()
        Detalhe_Localizacao.Inicializar()
    End Sub

    ''' <summary>Reads the product's row of the branch (its location comes into the code field); False when the branch has none.</summary>
    Public Function Acha1_Por_Filial(Ordem_Filial As Integer) As Boolean
        Dim Produto = Ordem_Prod_Serv
        Return Acha1(Function(L) L.Ordem_Prod_Serv = Produto AndAlso L.Ordem_Filial = Ordem_Filial, Nothing, True)
    End Function

    ''' <summary>Reads a row of the product; its branch and location come into the code fields.</summary>
    Public Overrides Function Acha1(Condicao As Linq.Expressions.Expression(Of Func(Of View_Prod_Serv_Localizacoes, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If Not MyBase.Acha1(Condicao, Incluir, Novo_Contexto) Then Return False
        Dim Filial = Linha.Ordem_Filial, Localizacao = Linha.Ordem_Localizacao
        Detalhe_Filial.Valor_Salvar = Filial
        Detalhe_Localizacao.Valor_Salvar = Localizacao
        Return True
    End Function

    ''' <summary>
    ''' Checks that a branch and a location were given (Campo_Obrigatorio_Branco "Filial" / "Localização") and that no
    ''' other row of the product is of that branch (Campo_Incorreto "Filial Ja Existe"), then writes the row.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Linha.Ordem_Prod_Serv = Ordem_Prod_Serv
        Linha.Ordem_Filial = Ordem_Detalhe(Detalhe_Filial)
        Linha.Ordem_Localizacao = Ordem_Detalhe(Detalhe_Localizacao)
        If Linha.Ordem_Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "Informe a filial.")
        If Linha.Ordem_Localizacao = 0 Then Throw New Campo_Obrigatorio_Branco("Localização", "Informe a localização.")
        Dim Produto = Linha.Ordem_Prod_Serv, Filial = Linha.Ordem_Filial, Ordem = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Contexto.Set(Of View_Prod_Serv_Localizacoes)().Any(Function(L) L.Ordem_Prod_Serv = Produto AndAlso L.Ordem_Filial = Filial AndAlso L.Ordem <> Ordem) Then
                Throw New Campo_Incorreto("Filial Ja Existe", "Esta filial já tem uma localização gravada para este produto.")
            End If
        End Using
        MyBase.Gravar_Linha()
    End Sub

End Class
