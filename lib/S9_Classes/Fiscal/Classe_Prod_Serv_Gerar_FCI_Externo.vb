Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The products of the FCI file (View_Prod_Serv_Gerar_FCI_Externo): those marked Gerar_FCI_Externo, with their NCM,
''' sale unit, origin and the imported share of their latest FCI (Prod_Serv_FCI.Percentual).
''' </summary>
Public Class Classe_Prod_Serv_Gerar_FCI_Externo
    Inherits S9Classe_Dados(Of View_Prod_Serv_Gerar_FCI_Externo)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Lista_Filtrada As New ObservableCollection(Of View_Prod_Serv_Gerar_FCI_Externo)

    ''' <summary>The file's row of each product chosen (all those marked when no product is given).</summary>
    Public Function Linhas_Produtos(Optional Ordens_Prod_Serv As List(Of Integer) = Nothing) As List(Of View_Prod_Serv_Gerar_FCI_Externo)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Produtos = Contexto.Set(Of Prod_Serv)().AsQueryable()
            If Ordens_Prod_Serv Is Nothing Then
                Produtos = Produtos.Where(Function(P) P.Gerar_FCI_Externo)
            Else
                Produtos = Produtos.Where(Function(P) Ordens_Prod_Serv.Contains(P.Ordem))
            End If
            Dim Linhas = (From P In Produtos
                          From N In Contexto.Set(Of NCM)().Where(Function(N) N.Ordem = P.Ordem_NCM).DefaultIfEmpty()
                          From U In Contexto.Set(Of Unidades_Venda)().Where(Function(U) U.Ordem = P.Ordem_Unidade_Venda).DefaultIfEmpty()
                          Order By P.Nome
                          Select P.Ordem, P.Codigo, P.Nome, Codigo_NCM = N.Codigo, Unidade = U.Codigo, P.Origem,
                                 Percentual = Contexto.Set(Of Prod_Serv_FCI)().Where(Function(F) F.Ordem_Prod_Serv = P.Ordem).
                                                  OrderByDescending(Function(F) F.Data).ThenByDescending(Function(F) F.Ordem).
                                                  Select(Function(F) CType(F.Percentual, Decimal?)).FirstOrDefault()).ToList()
            Return Linhas.Select(Function(L) New View_Prod_Serv_Gerar_FCI_Externo With {.Ordem = L.Ordem, .Codigo = L.Codigo, .Nome = L.Nome,
                                     .Codigo_NCM = L.Codigo_NCM, .Unidade = L.Unidade, .Origem = L.Origem,
                                     .FCI_Perc_Importado = L.Percentual.GetValueOrDefault()}).ToList()
        End Using
    End Function

End Class
