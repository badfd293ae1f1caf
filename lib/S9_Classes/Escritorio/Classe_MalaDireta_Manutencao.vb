Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The mailing list (table View_Mala_Direta_Manutencao): listed by name a page at a time, edited in the grid
''' and saved together (Gravar_Lista), chosen rows deleted.
''' </summary>
Public Class Classe_MalaDireta_Manutencao
    Inherits S9Classe_Dados(Of View_Mala_Direta_Manutencao)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Qtde_Por_Pagina = 100
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Contexto_Pesquisa.Set(Of View_Mala_Direta_Manutencao)().OrderBy(Function(M) M.Nome).ThenBy(Function(M) M.Ordem)
    End Function

    ''' <summary>Lists the first page (Acrescentar: after the rows already listed).</summary>
    Public Overloads Sub Pesquisar(Acrescentar As Boolean)
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar:=True, Acrescentar:=Acrescentar)
    End Sub

    ''' <summary>Deletes the rows chosen and takes them off the list.</summary>
    Public Sub Excluir_Registros(Registros As IEnumerable(Of View_Mala_Direta_Manutencao))
        Dim Itens = Registros.ToList()
        Dim Ordens = Itens.Select(Function(R) R.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Contexto.Set(Of View_Mala_Direta_Manutencao)().RemoveRange(Contexto.Set(Of View_Mala_Direta_Manutencao)().Where(Function(M) Ordens.Contains(M.Ordem)).ToList())
            Contexto.SaveChanges()
        End Using
        If Lista Is Nothing Then Exit Sub
        For Each Item In Itens
            If Lista.Contains(Item) Then
                Contexto_Lista.Entry(Item).State = Entity.EntityState.Detached
                Lista.Remove(Item)
            End If
        Next
    End Sub

End Class
