Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The prices of a product by quantity (the quantity range tab of the product register): up to six ranges
''' (Prod_Serv_Preco_Faixa_Qtde rows of Ordem_Prod_Serv, one per Faixa), each with the quantities it goes from and to and
''' its unit price. A range with no "to" quantity is not used. Gravar checks and writes them; Preco_Da_Quantidade gives
''' the price a sale of some quantity takes.
''' </summary>
Public Class Classe_ProdServ_Precos_Faixa_Qtde
    Inherits S9Classe_Dados(Of Prod_Serv_Preco_Faixa_Qtde)

    Public Const Qtde_Faixas As Integer = 6

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    ''' <summary>The product whose ranges these are.</summary>
    Public Property Ordem_Prod_Serv As Integer

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of Prod_Serv_Preco_Faixa_Qtde)().Where(Function(F) F.Ordem_Prod_Serv = Ordem).OrderBy(Function(F) F.Faixa)
    End Function

    ''' <summary>
    ''' Reads the product's ranges into Lista, which always holds the six ranges in order (those not stored come empty);
    ''' Somente_Leitura: they are only shown, not written.
    ''' </summary>
    Public Overloads Sub Pesquisar(Somente_Leitura As Boolean)
        Contexto_Lista = Nothing
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Sem_Rastreamento:=Somente_Leitura, Sem_Evento:=True)
        Dim Lidas = Lista.Cast(Of Prod_Serv_Preco_Faixa_Qtde)().ToList()
        If Somente_Leitura Then
            Inicia_Lista_Nao_Editavel(Completar_Faixas(Lidas, Ordem_Prod_Serv))
        Else
            Inicia_Lista_Editavel()
            For Each Faixa In Completar_Faixas(Lidas, Ordem_Prod_Serv)
                Lista.Add(Faixa)
            Next
        End If
    End Sub

    ''' <summary>The six ranges of a product in order: those given, and an empty one for each place they leave free.</summary>
    Public Shared Function Completar_Faixas(Faixas As IEnumerable(Of Prod_Serv_Preco_Faixa_Qtde), Ordem_Prod_Serv As Integer) As List(Of Prod_Serv_Preco_Faixa_Qtde)
        Dim Todas As New List(Of Prod_Serv_Preco_Faixa_Qtde)
        For Numero = 1 To Qtde_Faixas
            Dim N = Numero
            Todas.Add(If(Faixas.FirstOrDefault(Function(F) F.Faixa = N), New Prod_Serv_Preco_Faixa_Qtde With {.Ordem_Prod_Serv = Ordem_Prod_Serv, .Faixa = N}))
        Next
        Return Todas
    End Function

    ''' <summary>
    ''' Checks the ranges in order: a used range (one with a "to" quantity) must start at or before its end ("Até n"
    ''' wrong) and after the end of the used range before it ("De n" wrong). Throws Campo_Incorreto naming the field.
    ''' </summary>
    Public Shared Sub Validar(Faixas As IEnumerable(Of Prod_Serv_Preco_Faixa_Qtde))
        Dim Fim_Anterior As Decimal? = Nothing
        For Each Faixa In Faixas.Where(Function(F) F.Qtde_Ate > 0).OrderBy(Function(F) F.Faixa)
            If Faixa.Qtde_De > Faixa.Qtde_Ate Then
                Throw New Campo_Incorreto("Até " & Faixa.Faixa, "A quantidade final da faixa " & Faixa.Faixa & " deve ser maior ou igual à quantidade inicial.")
            End If
            If Fim_Anterior.HasValue AndAlso Faixa.Qtde_De <= Fim_Anterior.Value Then
                Throw New Campo_Incorreto("De " & Faixa.Faixa, "A quantidade inicial da faixa " & Faixa.Faixa & " deve ser maior que a quantidade final da faixa anterior.")
            End If
            Fim_Anterior = Faixa.Qtde_Ate
        Next
    End Sub

    ''' <summary>Checks the ranges and writes the used ones; an unused range that was stored is deleted.</summary>
    Public Sub Gravar()
        Dim Faixas = Lista.Cast(Of Prod_Serv_Preco_Faixa_Qtde)().ToList()
        Validar(Faixas)
        For Each Faixa In Faixas
            Faixa.Ordem_Prod_Serv = Ordem_Prod_Serv
            If Faixa.Qtde_Ate <= 0 Then Lista.Remove(Faixa)
        Next
        Gravar_Lista()
    End Sub

    ''' <summary>
    ''' The unit price of the range that holds the quantity; above the last used range, that range's price; below the
    ''' first, the first one's. Nothing when no range is used.
    ''' </summary>
    Public Shared Function Preco_Da_Quantidade(Faixas As IEnumerable(Of Prod_Serv_Preco_Faixa_Qtde), Quantidade As Decimal) As Decimal?
        Dim Usadas = Faixas.Where(Function(F) F.Qtde_Ate > 0).OrderBy(Function(F) F.Faixa).ToList()
        If Usadas.Count = 0 Then Return Nothing
        Dim Faixa = Usadas.FirstOrDefault(Function(F) Quantidade >= F.Qtde_De AndAlso Quantidade <= F.Qtde_Ate)
        If Faixa Is Nothing Then Faixa = If(Quantidade > Usadas.Last().Qtde_Ate, Usadas.Last(), Usadas.First())
        Return Faixa.Preco
    End Function

End Class
