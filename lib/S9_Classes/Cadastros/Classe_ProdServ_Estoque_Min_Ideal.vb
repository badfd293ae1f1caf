Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The minimum and ideal stock of a product in each branch (the stock tab of the product register): Pesquisar lists a
''' row per branch, a branch without one getting a new row; Gravar_Lista writes those changed or new (with the day they
''' were set).
''' </summary>
Public Class Classe_ProdServ_Estoque_Min_Ideal
    Inherits S9Classe_Dados(Of View_Prod_Serv_Estoque_Min_Ideal)

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    Public Property Ordem_Prod_Serv As Integer

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Produto = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of View_Prod_Serv_Estoque_Min_Ideal)().Where(Function(E) E.Ordem_Prod_Serv = Produto).OrderBy(Function(E) E.Ordem_Filial)
    End Function

    ''' <summary>Lists the product's row of every branch, with the branch's code and name.</summary>
    Public Overrides Sub Pesquisar()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Sem_Evento:=True)
        Dim Filiais = Contexto_Lista.Set(Of Filiais)().AsNoTracking().OrderBy(Function(F) F.Ordem).ToList()
        Dim Linhas = Lista.Cast(Of View_Prod_Serv_Estoque_Min_Ideal)().ToList()
        For Each Filial In Filiais
            Dim Item = Linhas.FirstOrDefault(Function(E) E.Ordem_Filial = Filial.Ordem)
            If Item Is Nothing Then
                ' The row an earlier search added and nothing wrote yet is listed again, with what was typed in it.
                Item = Contexto_Lista.Set(Of View_Prod_Serv_Estoque_Min_Ideal)().Local.FirstOrDefault(Function(E) E.Ordem_Filial = Filial.Ordem)
                If Item Is Nothing Then
                    Item = New View_Prod_Serv_Estoque_Min_Ideal With {.Ordem_Prod_Serv = Ordem_Prod_Serv, .Ordem_Filial = Filial.Ordem}
                    Contexto_Lista.Set(Of View_Prod_Serv_Estoque_Min_Ideal)().Add(Item)
                End If
                Lista.Add(Item)
            End If
            Item.Codigo_Filial = Filial.Codigo
            Item.Nome_Filial = Filial.Nome
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>Writes the rows changed or new of the product Ordem_Prod_Serv (a product just written gets its key here).</summary>
    Public Sub Gravar(Ordem_Prod_Serv As Integer)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        For Each Entrada In Contexto_Lista.ChangeTracker.Entries(Of View_Prod_Serv_Estoque_Min_Ideal)().ToList()
            If Entrada.State = Data.Entity.EntityState.Added AndAlso Entrada.Entity.Estoque_Minimo = 0 AndAlso Entrada.Entity.Estoque_Ideal = 0 Then
                Entrada.State = Data.Entity.EntityState.Detached
                Continue For
            End If
            If Entrada.State = Data.Entity.EntityState.Added OrElse Entrada.State = Data.Entity.EntityState.Modified Then
                Entrada.Entity.Ordem_Prod_Serv = Ordem_Prod_Serv
                Entrada.Entity.Data_Estoque_Min_Ideal = Date.Today
            End If
        Next
        Gravar_Lista()
    End Sub

End Class
