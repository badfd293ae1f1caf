Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The similar products of a product (Prod_Serv_Similares rows of Ordem_Prod_Serv), the similar products tab of the
''' product register: Lista shows them (View_Prod_Serv_Similares); those added to or taken out of it are written
''' with the product (Gravar_Lista).
''' </summary>
Public Class Classe_ProdServ_Similares
    Inherits S9Classe_Dados(Of Prod_Serv_Similares)

    Private ReadOnly _Removidos As New List(Of Integer)

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    ''' <summary>The product whose similar ones these are.</summary>
    Public Property Ordem_Prod_Serv As Integer

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of View_Prod_Serv_Similares)().Where(Function(S) S.Ordem_Prod_Serv = Ordem).OrderBy(Function(S) S.Nome)
    End Function

    Public Overrides Sub Pesquisar()
        _Removidos.Clear()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Sem_Rastreamento:=True)
    End Sub

    ''' <summary>
    ''' Adds the products chosen to the similar ones; returns why some were left out ("" when none was): the product
    ''' itself and those already in the list.
    ''' </summary>
    Public Function Adiciona_Lista(Produtos As IEnumerable(Of Prod_Serv_Busca)) As String
        If Lista Is Nothing Then Inicia_Lista_Nao_Editavel(Of View_Prod_Serv_Similares)()
        Dim Atuais = Lista.OfType(Of View_Prod_Serv_Similares)().ToList()
        Dim Recusados As New List(Of String)
        For Each Produto In Produtos
            If Produto.Ordem = Ordem_Prod_Serv Then
                Recusados.Add(Produto.Codigo & " - " & Produto.Nome & " (o próprio produto)")
            ElseIf Atuais.Any(Function(S) S.Ordem_Prod_Serv_Similar = Produto.Ordem) Then
                Recusados.Add(Produto.Codigo & " - " & Produto.Nome & " (já é similar)")
            Else
                Dim Novo As New View_Prod_Serv_Similares With {.Ordem_Prod_Serv = Ordem_Prod_Serv, .Ordem_Prod_Serv_Similar = Produto.Ordem, .Codigo = Produto.Codigo, .Nome = Produto.Nome}
                Lista.Add(Novo)
                Atuais.Add(Novo)
            End If
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
        If Recusados.Count = 0 Then Return ""
        Return "Não foram adicionados:" & vbNewLine & String.Join(vbNewLine, Recusados)
    End Function

    ''' <summary>Takes the similar products given out of the list.</summary>
    Public Sub Remover_Lista(Similares As IEnumerable(Of View_Prod_Serv_Similares))
        For Each Similar In Similares.ToList()
            If Similar.Ordem <> 0 Then _Removidos.Add(Similar.Ordem)
            Lista.Remove(Similar)
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>Writes the similar products added to the list and deletes those taken out of it.</summary>
    Public Overrides Sub Gravar_Lista()
        If Lista Is Nothing Then Exit Sub
        Dim Novos = Lista.OfType(Of View_Prod_Serv_Similares)().Where(Function(S) S.Ordem = 0).ToList()
        If Novos.Count = 0 AndAlso _Removidos.Count = 0 Then Exit Sub
        Dim Ordens = _Removidos.ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Contexto.Set(Of Prod_Serv_Similares)().RemoveRange(Contexto.Set(Of Prod_Serv_Similares)().Where(Function(S) Ordens.Contains(S.Ordem)).ToList())
            Dim Gravados As New List(Of Tuple(Of View_Prod_Serv_Similares, Prod_Serv_Similares))
            For Each Novo In Novos
                Dim Linha_Nova As New Prod_Serv_Similares With {.Ordem_Prod_Serv = Ordem_Prod_Serv, .Ordem_Prod_Serv_Similar = Novo.Ordem_Prod_Serv_Similar}
                Contexto.Set(Of Prod_Serv_Similares)().Add(Linha_Nova)
                Gravados.Add(Tuple.Create(Novo, Linha_Nova))
            Next
            Salvar(Contexto, False)
            For Each Par In Gravados
                Par.Item1.Ordem = Par.Item2.Ordem
            Next
        End Using
        _Removidos.Clear()
    End Sub

End Class
