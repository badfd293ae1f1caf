Imports System.Collections.Specialized
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The fractioning of a product (Prod_Serv_Fracionamento rows of Ordem_Prod_Serv), the fractioning tab of the product
''' register: Lista shows them (View_Prod_Serv_Fracionamento), Linha is the one edited. A row taken out of Lista is
''' deleted when the product is written (Gravar_Lista).
''' </summary>
Public Class Classe_ProdServ_Fracionamento
    Inherits S9Classe_Dados(Of Prod_Serv_Fracionamento)

    Private ReadOnly _Removidos As New List(Of Integer)

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    ''' <summary>The product being fractioned.</summary>
    Public Property Ordem_Prod_Serv As Integer

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of View_Prod_Serv_Fracionamento)().Where(Function(F) F.Ordem_Prod_Serv = Ordem).OrderBy(Function(F) F.Ordem)
    End Function

    ''' <summary>Lists the fractionings of the product; the rows later taken out of the list are kept to be deleted.</summary>
    Public Overrides Sub Pesquisar()
        _Removidos.Clear()
        MyBase.Pesquisar()
        If Lista IsNot Nothing Then AddHandler DirectCast(Lista, INotifyCollectionChanged).CollectionChanged, AddressOf Lista_Alterada
    End Sub

    Private Sub Lista_Alterada(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.OldItems Is Nothing Then Exit Sub
        For Each Item In e.OldItems.OfType(Of View_Prod_Serv_Fracionamento)()
            If Item.Ordem <> 0 Then _Removidos.Add(Item.Ordem)
        Next
    End Sub

    ''' <summary>Starts a fractioning of the product Ordem_Prod_Serv.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Prod_Serv As Integer)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        MyBase.Nova_Linha()
        Linha.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    ''' <summary>Reads a fractioning with the code and name of the product it gives.</summary>
    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If Not MyBase.Acha1(Ordem, Incluir, Novo_Contexto) Then Return False
        Dim Fracionado = Linha.Ordem_Prod_Serv_Fracionado
        Dim Produto = Contexto_Linha.Set(Of Prod_Serv)().Where(Function(P) P.Ordem = Fracionado).Select(Function(P) New With {P.Codigo, P.Nome}).FirstOrDefault()
        If Produto IsNot Nothing Then
            Linha.Codigo_Prod_Serv_Fracionado = Produto.Codigo
            Linha.Nome_Prod_Serv_Fracionado = Produto.Nome
        End If
        Return True
    End Function

    ''' <summary>Writes the fractioning: it needs the product it gives (not the product itself) and a quantity.</summary>
    Public Overrides Sub Gravar_Linha()
        Validar(Linha)
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Refuses a fractioning without the product it gives, into the product itself, or without a quantity.</summary>
    Public Shared Sub Validar(Linha As Prod_Serv_Fracionamento)
        If Linha.Ordem_Prod_Serv_Fracionado = 0 Then Throw New Campo_Obrigatorio_Branco("Produto Fracionado")
        If Linha.Ordem_Prod_Serv_Fracionado = Linha.Ordem_Prod_Serv Then Throw New Campo_Incorreto("Produto Fracionado", "Um produto não pode ser fracionado nele mesmo.")
        If Linha.Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade")
    End Sub

    ''' <summary>Deletes the fractionings taken out of Lista.</summary>
    Public Overrides Sub Gravar_Lista()
        If _Removidos.Count > 0 Then
            Dim Ordens = _Removidos.ToList()
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Contexto.Set(Of Prod_Serv_Fracionamento)().RemoveRange(Contexto.Set(Of Prod_Serv_Fracionamento)().Where(Function(F) Ordens.Contains(F.Ordem)).ToList())
                Salvar(Contexto, True)
            End Using
            _Removidos.Clear()
        End If
        MyBase.Gravar_Lista()
    End Sub

End Class
