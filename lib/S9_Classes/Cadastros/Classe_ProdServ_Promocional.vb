Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The promotional prices of a product (Prod_Serv_Promocao rows of Ordem_Prod_Serv), the promotions tab of the
''' product register: a price of a branch and price table for a period. Lista shows them
''' (View_Prod_Serv_Promocional); Linha is the one edited, with the table's own price in Preco_Atual.
''' </summary>
Public Class Classe_ProdServ_Promocional
    Inherits S9Classe_Dados(Of Prod_Serv_Promocao)

    Private _Preco_Atual As Decimal

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        Detalhe_Filial = New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    End Sub

    ''' <summary>The product of the promotions.</summary>
    Public Property Ordem_Prod_Serv As Integer

    ''' <summary>The branch of the promotion edited.</summary>
    Public ReadOnly Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)

    ''' <summary>The product's price in the promotion's price table (Acha_Preco).</summary>
    Public Property Preco_Atual As Decimal
        Get
            Return _Preco_Atual
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Atual, value)
        End Set
    End Property

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of View_Prod_Serv_Promocional)().Where(Function(P) P.Ordem_Prod_Serv = Ordem).
            OrderByDescending(Function(P) P.Data_Inicial).ThenBy(Function(P) P.Ordem)
    End Function

    ''' <summary>Lists the promotions of the product; Atualizar reads them again from the database.</summary>
    Public Overloads Sub Pesquisar(Optional Atualizar As Boolean = False)
        Executa_Pesquisa(If(Atualizar, Nothing, Monta_Query_Pro(Contexto_Lista)), 1, Atualizar)
    End Sub

    ''' <summary>Starts a promotion of the product (of no branch, table or period yet).</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Prod_Serv = Ordem_Prod_Serv
        Detalhe_Filial.Inicializar()
        Preco_Atual = 0
    End Sub

    ''' <summary>Reads a promotion with its branch and the table's price.</summary>
    Public Overrides Function Acha1(Condicao As Linq.Expressions.Expression(Of Func(Of Prod_Serv_Promocao, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If Not MyBase.Acha1(Condicao, Incluir, Novo_Contexto) Then Return False
        Detalhe_Filial.Valor_Salvar = Linha.Ordem_Filial
        Acha_Preco()
        Return True
    End Function

    ''' <summary>Reads into Preco_Atual the product's price in the price table of the promotion (0 when none).</summary>
    Public Sub Acha_Preco()
        If Linha Is Nothing OrElse Linha.Ordem_Tabela_Preco = 0 Then
            Preco_Atual = 0
            Exit Sub
        End If
        Dim Produto = Ordem_Prod_Serv
        Dim Tabela = Linha.Ordem_Tabela_Preco
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Preco_Atual = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Prod_Serv = Produto AndAlso P.Ordem_Tabela_Preco = Tabela).
                Select(Function(P) P.Preco).DefaultIfEmpty(0D).FirstOrDefault()
        End Using
    End Sub

    ''' <summary>Writes the promotion edited, of the branch chosen in Detalhe_Filial.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing Then
            Linha.Ordem_Prod_Serv = Ordem_Prod_Serv
            Linha.Ordem_Filial = If(IsNumeric(Detalhe_Filial.Valor_Salvar), CInt(Detalhe_Filial.Valor_Salvar), 0)
            Validar(Linha)
        End If
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Refuses a promotion without branch, price table, first or last day or price, or ending before it starts.</summary>
    Public Shared Sub Validar(Linha As Prod_Serv_Promocao)
        If Linha.Ordem_Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Linha.Ordem_Tabela_Preco = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela de Preços")
        If Not Linha.Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Linha.Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Linha.Data_Final.Value.Date < Linha.Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
        If Linha.Preco <= 0 Then Throw New Campo_Obrigatorio_Branco("Preço")
    End Sub

    ''' <summary>Deletes the promotions given and takes them out of Lista.</summary>
    Public Sub Remover_Precos_Promocionais(Promocoes As IEnumerable(Of View_Prod_Serv_Promocional))
        Dim Ordens = Promocoes.Select(Function(P) P.Ordem).ToList()
        Apagar(Function(P) Ordens.Contains(P.Ordem))
        If Lista IsNot Nothing Then
            For Each Promocao In Promocoes.ToList()
                Lista.Remove(Promocao)
            Next
        End If
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>Deletes the promotions of the product that ended before today, and lists the others again.</summary>
    Public Sub Remover_Precos_Promocionais_Expirados()
        Dim Produto = Ordem_Prod_Serv
        Dim Hoje = Date.Today
        Apagar(Function(P) P.Ordem_Prod_Serv = Produto AndAlso P.Data_Final < Hoje)
        Pesquisar(True)
    End Sub

    Private Sub Apagar(Condicao As Linq.Expressions.Expression(Of Func(Of Prod_Serv_Promocao, Boolean)))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Linhas = Contexto.Set(Of Prod_Serv_Promocao)().Where(Condicao).ToList()
            If Linhas.Count = 0 Then Exit Sub
            Contexto.Set(Of Prod_Serv_Promocao)().RemoveRange(Linhas)
            Salvar(Contexto, True)
        End Using
    End Sub

End Class
