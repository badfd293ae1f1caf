Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure
Imports S9_Classe_Dados

''' <summary>
''' The stock effect of one product item of a written movement (Classe_Movimento.Estoque_Det_De_Item):
''' Salva makes the item count in the product's stock (its Estoque_Efetivado takes its quantity),
''' in the database and in the movement's list. A product's stock is what the effected items bring
''' in less what they take out (Classe_ProdServ_Estoque).
''' </summary>
Public Class Estoque_Det

    Private ReadOnly _Movimento As Classe_Movimento
    Private ReadOnly _Item As Movimento_Item

    Public Sub New(Movimento As Classe_Movimento, Item As Movimento_Item)
        _Movimento = Movimento
        _Item = Item
    End Sub

    ''' <summary>
    ''' Writes the item's stock effect with its lots and serial numbers marked as a movement's save marks them
    ''' (Controlador_Itens.Marcar_Lotes_Series), and marks its movement's stock effected (Efetivado_Estoque) and no longer
    ''' undone (Desefetivado_Estoque), on its search row too (View_Movimento_Pesquisa, which the searches and the cashier's list read); an item not yet written is written
    ''' with its movement. The rows the screen's context holds take what was written, as stored and as current, so the
    ''' screen's next save (an undo, an edit) writes from what the database holds.
    ''' </summary>
    Public Sub Salva()
        Dim Linha_Item = _Item.Linha_Banco_Dados
        Linha_Item.Estoque_Efetivado = Linha_Item.Quantidade
        If Linha_Item.Ordem = 0 Then
            _Movimento.Linha.Efetivado_Estoque = True : _Movimento.Linha.Desefetivado_Estoque = False
            _Movimento.Gravar()
            Exit Sub
        End If
        Dim Ordem = Linha_Item.Ordem
        Dim Alterado = _Movimento.Movimento_Alterado
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Gravado = Contexto.Set(Of View_Movimento_Prod_Serv)().FirstOrDefault(Function(I) I.Ordem = Ordem)
            If Gravado Is Nothing Then Exit Sub
            Gravado.Estoque_Efetivado = Linha_Item.Quantidade
            Dim Ordem_Movimento = Gravado.Ordem_Movimento
            Dim Movimento = Contexto.Set(Of Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem_Movimento)
            If Movimento IsNot Nothing Then Movimento.Efetivado_Estoque = True : Movimento.Desefetivado_Estoque = False
            Dim Pesquisa = Contexto.Set(Of View_Movimento_Pesquisa)().Find(Ordem_Movimento)
            If Pesquisa IsNot Nothing Then Pesquisa.Estoque_Efetivado = True : Pesquisa.Desefetivado = _Movimento.Linha.Desefetivado_Financeiro
            _Movimento.Controlador_Itens.Marcar_Lotes_Series(Contexto, {Gravado})
            Contexto.ChangeTracker.DetectChanges()
            Dim Escritos = DirectCast(Contexto, IObjectContextAdapter).ObjectContext.ObjectStateManager.GetObjectStateEntries(EntityState.Modified).
                               Select(Function(E) New With {E.EntityKey, .Valores = E.GetModifiedProperties().ToDictionary(Function(Nome) Nome, Function(Nome) E.CurrentValues(Nome))}).ToList()
            Contexto.SaveChanges()
            Dim Tela = DirectCast(_Movimento.Contexto_Linha, IObjectContextAdapter).ObjectContext.ObjectStateManager
            For Each Escrito In Escritos
                Dim Lido As ObjectStateEntry = Nothing
                If Not Tela.TryGetObjectStateEntry(Escrito.EntityKey, Lido) Then Continue For
                For Each Valor In Escrito.Valores
                    Dim Campo = _Movimento.Contexto_Linha.Entry(Lido.Entity).Property(Valor.Key)
                    Campo.OriginalValue = Valor.Value : Campo.CurrentValue = Valor.Value
                Next
            Next
        End Using
        _Movimento.Linha.Efetivado_Estoque = True : _Movimento.Linha.Desefetivado_Estoque = False
        _Movimento.Movimento_Alterado = Alterado
    End Sub

End Class
