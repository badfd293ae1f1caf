Imports S9_Classe_Dados

''' <summary>
''' The product filters of the price tools (keys; 0 = no filter): Aplicar gives the active products that match all of
''' them; the supplier filter takes the products registered with that supplier.
''' </summary>
Public Class Filtro_Produtos_Preco

    Public Property Ordem_Prod_Serv As Integer
    Public Property Ordem_Classe As Integer
    Public Property Ordem_Subclasse As Integer
    Public Property Ordem_Grupo As Integer
    Public Property Ordem_Familia As Integer
    Public Property Ordem_Pesquisa1 As Integer
    Public Property Ordem_Pesquisa2 As Integer
    Public Property Ordem_Pesquisa3 As Integer
    Public Property Ordem_Fornecedor As Integer
    Public Property Ordem_Fabricante As Integer

    Public Function Aplicar(Contexto As S9DbContext) As IQueryable(Of Prod_Serv)
        Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Not P.Inativo)
        Dim F = Me
        If F.Ordem_Prod_Serv <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem = F.Ordem_Prod_Serv)
        If F.Ordem_Classe <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Classe = F.Ordem_Classe)
        If F.Ordem_Subclasse <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Subclasse = F.Ordem_Subclasse)
        If F.Ordem_Grupo <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Grupo = F.Ordem_Grupo)
        If F.Ordem_Familia <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Familia = F.Ordem_Familia)
        If F.Ordem_Pesquisa1 <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Pesquisa1 = F.Ordem_Pesquisa1)
        If F.Ordem_Pesquisa2 <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Pesquisa2 = F.Ordem_Pesquisa2)
        If F.Ordem_Pesquisa3 <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Pesquisa3 = F.Ordem_Pesquisa3)
        If F.Ordem_Fabricante <> 0 Then Produtos = Produtos.Where(Function(P) P.Ordem_Fabricante = F.Ordem_Fabricante)
        If F.Ordem_Fornecedor <> 0 Then
            Dim Do_Fornecedor = Contexto.Set(Of Prod_Serv_Fornecedores)().Where(Function(S) S.Ordem_Cli_For = F.Ordem_Fornecedor).Select(Function(S) S.Ordem_Prod_Serv)
            Produtos = Produtos.Where(Function(P) Do_Fornecedor.Contains(P.Ordem))
        End If
        Return Produtos.OrderBy(Function(P) P.Nome)
    End Function

End Class
