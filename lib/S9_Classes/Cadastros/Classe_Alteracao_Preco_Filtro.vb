Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

''' <summary>
''' The choices of the price change: the price table whose prices are changed (Ordem_Tabela_Preco1, required)
''' and a second one shown beside it (Ordem_Tabela_Preco2, 0 = none), and which products are listed: those of the
''' filters (keys; 0 = no filter: product, class, subclass, group, family, maker, the three searches, the supplier
''' registered with the product, the entry invoice number), without the inactive ones (Nao_Mostrar_Inativos), only
''' those with no price in table 1 (Precos_Zerados), only those with stock in the branch Ordem_Filial (Estoque; 0: in
''' any branch).
''' </summary>
Public Class Classe_Alteracao_Preco_Filtro

    Public Property Ordem_Tabela_Preco1 As Integer
    Public Property Ordem_Tabela_Preco2 As Integer

    Public Property Nao_Mostrar_Inativos As Boolean
    Public Property Mostrar_Codigos_Barras_Adicionais_Produtos As Boolean
    Public Property Precos_Zerados As Boolean
    Public Property Estoque As Boolean

    Public Property Nota_Fiscal_Entrada As String = ""

    Public Property Ordem_Prod_Serv As Integer
    Public Property Ordem_Classe As Integer
    Public Property Ordem_Subclasse As Integer
    Public Property Ordem_Grupo As Integer
    Public Property Ordem_Familia As Integer
    Public Property Ordem_Fabricante As Integer
    Public Property Ordem_Pesquisa1 As Integer
    Public Property Ordem_Pesquisa2 As Integer
    Public Property Ordem_Pesquisa3 As Integer
    Public Property Ordem_Fornecedor As Integer
    Public Property Ordem_Filial As Integer

    Public Function Aplicar(Contexto As S9DbContext) As IQueryable(Of Prod_Serv)
        Return Aplicar(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Fornecedores)(), Contexto.Set(Of Prod_Serv_Precos)(),
                       Contexto.Set(Of View_Movimento_Prod_Serv)(), Contexto.Set(Of Movimento)())
    End Function

    ''' <summary>The products of Produtos the filters take, by name.</summary>
    Public Function Aplicar(Produtos As IQueryable(Of Prod_Serv), Fornecedores As IQueryable(Of Prod_Serv_Fornecedores), Precos As IQueryable(Of Prod_Serv_Precos),
                            Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento)) As IQueryable(Of Prod_Serv)
        Dim F = Me
        Dim Consulta = Classe_Base_Filtro_Prod_Serv(Of Prod_Serv).Produtos_Da_Classificacao(Produtos, {Ordem_Classe, Ordem_Subclasse, Ordem_Grupo, Ordem_Familia, Ordem_Fabricante,
                                                                                                     Ordem_Pesquisa1, Ordem_Pesquisa2, Ordem_Pesquisa3}, 0)
        If Nao_Mostrar_Inativos Then Consulta = Consulta.Where(Function(P) Not P.Inativo)
        If F.Ordem_Prod_Serv <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem = F.Ordem_Prod_Serv)
        If F.Ordem_Fornecedor <> 0 Then
            Dim Do_Fornecedor = Fornecedores.Where(Function(S) S.Ordem_Cli_For = F.Ordem_Fornecedor).Select(Function(S) S.Ordem_Prod_Serv)
            Consulta = Consulta.Where(Function(P) Do_Fornecedor.Contains(P.Ordem))
        End If
        Dim Nota = If(Nota_Fiscal_Entrada, "").Trim()
        If Nota <> "" Then
            Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Operacao.Entrada))
            Dim Da_Nota = From M In Movimentos
                          Join I In Itens On I.Ordem_Movimento Equals M.Ordem
                          Where M.Entrada_Saida = Entrada AndAlso M.Documento = Nota AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida
                          Select I.Ordem_Prod_Serv
            Consulta = Consulta.Where(Function(P) Da_Nota.Contains(P.Ordem))
        End If
        If Precos_Zerados Then
            Dim Tabela = Ordem_Tabela_Preco1
            Dim Com_Preco = Precos.Where(Function(T) T.Ordem_Tabela_Preco = Tabela AndAlso T.Preco <> 0).Select(Function(T) T.Ordem_Prod_Serv)
            Consulta = Consulta.Where(Function(P) Not Com_Preco.Contains(P.Ordem))
        End If
        If Estoque Then Consulta = Classe_ProdServ_Estoque.Com_Estoque(Consulta, Itens, Movimentos, Ordem_Filial)
        Return Consulta.OrderBy(Function(P) P.Nome)
    End Function

End Class
