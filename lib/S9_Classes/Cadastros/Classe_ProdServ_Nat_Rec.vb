Imports S9_Classe_Dados

''' <summary>
''' The codes of the nature of revenue of a product (fiscal data tab of the product register, Prod_Serv_Nat_Rec): one
''' row per PIS/COFINS CST without contribution (the rows the product lacks are listed empty to be typed). They are
''' written with the product (Gravar) and are copied to the products chosen by classification when
''' they are found (Aplicar_Aos_Filtrados) or to every product (Copiar_Para).
''' </summary>
Public Class Classe_ProdServ_Nat_Rec
    Inherits Classe_Base_Filtro_Prod_Serv(Of Prod_Serv_Nat_Rec)

    ''' <summary>The PIS/COFINS CSTs whose operations take a code of the nature of revenue.</summary>
    Public Shared ReadOnly CSTs_Sem_Contribuicao As String() = {"04", "05", "06", "07", "08", "09"}

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ordem_Prod_Serv)
        AddHandler Pesquisa_Concluida, Sub(sender, e) Completar_CSTs(Lista, Me.Ordem_Prod_Serv)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of Prod_Serv_Nat_Rec)().Where(Function(N) N.Ordem_Prod_Serv = Ordem).OrderBy(Function(N) N.CST)
    End Function

    ''' <summary>Adds to Itens an empty row of the product for each CST without contribution it lacks.</summary>
    Public Shared Sub Completar_CSTs(Itens As IList, Ordem_Prod_Serv As Integer)
        If Itens Is Nothing Then Exit Sub
        For Each CST In CSTs_Sem_Contribuicao
            If Not Itens.OfType(Of Prod_Serv_Nat_Rec)().Any(Function(N) N.CST = CST) Then
                Itens.Add(New Prod_Serv_Nat_Rec With {.Ordem_Prod_Serv = Ordem_Prod_Serv, .CST = CST, .Codigo_Natureza_Receita = ""})
            End If
        Next
    End Sub

    ''' <summary>Writes the codes typed for the product (a row whose code was cleared is deleted; an empty new one is not written).</summary>
    Public Sub Gravar(Ordem As Integer)
        Ordem_Prod_Serv = Ordem
        If Lista Is Nothing Then Exit Sub
        For Each Item In Lista.OfType(Of Prod_Serv_Nat_Rec)().ToList()
            Item.Ordem_Prod_Serv = Ordem
            Dim Vazio = String.IsNullOrWhiteSpace(Item.Codigo_Natureza_Receita)
            Dim Entrada = Contexto_Lista.Entry(Item)
            If Entrada.State = Data.Entity.EntityState.Detached Then
                If Not Vazio Then Contexto_Lista.Set(Of Prod_Serv_Nat_Rec)().Add(Item)
            ElseIf Vazio Then
                Contexto_Lista.Set(Of Prod_Serv_Nat_Rec)().Remove(Item)
            End If
        Next
        Gravar_Lista_Sync()
    End Sub

    ''' <summary>The selection panel's Gravar writes the product's codes into the products found at once.</summary>
    Protected Overrides Sub Aplicar_Aos_Filtrados(Ordens As List(Of Integer))
        If Ordens.Count > 0 Then Copiar_Para(Ordens)
    End Sub

    ''' <summary>
    ''' Writes the codes of the product (the ones typed) into each product of Destinos, replacing their codes of the same
    ''' CSTs; Progresso is told how many were done. Returns how many products got them.
    ''' </summary>
    Public Function Copiar_Para(Destinos As IList(Of Integer), Optional Progresso As Action(Of Integer, Integer) = Nothing) As Integer
        Dim Codigos = Lista.OfType(Of Prod_Serv_Nat_Rec)().Where(Function(N) Not String.IsNullOrWhiteSpace(N.Codigo_Natureza_Receita)).
                      Select(Function(N) New With {N.CST, N.Codigo_Natureza_Receita}).ToList()
        If Codigos.Count = 0 Then Throw New Exception("Informe ao menos um código de natureza da receita para copiar.")
        Dim Feitos = 0
        For Each Bloco In Destinos.Select(Function(D, I) New With {D, I}).GroupBy(Function(X) X.I \ 500, Function(X) X.D)
            Dim Ordens = Bloco.ToList()
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Existentes = Contexto.Set(Of Prod_Serv_Nat_Rec)().Where(Function(N) Ordens.Contains(N.Ordem_Prod_Serv)).ToList()
                For Each Destino In Ordens
                    For Each Codigo In Codigos
                        Dim Linha_Destino = Existentes.FirstOrDefault(Function(N) N.Ordem_Prod_Serv = Destino AndAlso N.CST = Codigo.CST)
                        If Linha_Destino Is Nothing Then
                            Linha_Destino = New Prod_Serv_Nat_Rec With {.Ordem_Prod_Serv = Destino, .CST = Codigo.CST}
                            Contexto.Set(Of Prod_Serv_Nat_Rec)().Add(Linha_Destino)
                        End If
                        Linha_Destino.Codigo_Natureza_Receita = Codigo.Codigo_Natureza_Receita
                    Next
                Next
                Contexto.SaveChanges()
            End Using
            Feitos += Ordens.Count
            If Progresso IsNot Nothing Then Progresso(Feitos, Destinos.Count)
        Next
        Return Feitos
    End Function

End Class
