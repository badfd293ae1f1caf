Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The prices of a product in each price table, the prices tab of the product register: Lista holds one
''' View_Prod_Serv_Altera_Preco per table (Preco: the stored price, Novo_Preco: the price typed), and Gravar_Lista_Sync
''' writes the typed prices into Prod_Serv_Precos.
''' </summary>
Public Class Classe_ProdServ_Precos
    Inherits S9Classe_Dados(Of View_Prod_Serv_Altera_Preco)

    Private ReadOnly _Marcados As New HashSet(Of View_Prod_Serv_Altera_Preco)

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    Public Property Ordem_Prod_Serv As Integer

    ''' <summary>The price found by Classe_ProdServ.Buscar_Preco.</summary>
    Public Property Preco_Buscado As Decimal
    ''' <summary>Whether Preco_Buscado is a promotion's price.</summary>
    Public Property Preco_Promocional As Boolean

    ''' <summary>
    ''' Lists every price table with the product's price in it (0 when it has none), each with the current branch, the
    ''' product's stock there and its average and last cost there; Atualizar reads them again even when already listed.
    ''' </summary>
    Public Overloads Sub Pesquisar(Atualizar As Boolean)
        If Lista_Tem_Registros AndAlso Not Atualizar Then Exit Sub
        Dim Produto = Ordem_Prod_Serv
        Dim Filial = Ordem_Filial_Atual()
        Dim Linhas As List(Of View_Prod_Serv_Altera_Preco)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) P.Ordem_Prod_Serv = Produto).ToList()
            Linhas = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList().
                Select(Function(T) Linha_Da_Tabela(T, Precos.FirstOrDefault(Function(P) P.Ordem_Tabela_Preco = T.Ordem))).ToList()
            Dim Dados_Filial = Contexto.Set(Of Filiais)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Filial)
            Dim Custo = Contexto.Set(Of Prod_Serv_Filial)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem_Prod_Serv = Produto AndAlso C.Ordem_Filial = Filial)
            Dim Estoque = Classe_ProdServ_Estoque.Saldo(Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Movimento)().AsNoTracking(), Produto, Filial)
            For Each Item In Linhas
                Item.Codigo_Filial = If(Dados_Filial Is Nothing, "", Dados_Filial.Codigo)
                Item.Razao_Social_Filial = If(Dados_Filial Is Nothing, "", Dados_Filial.Razao_Social)
                Item.Qtde_Estoque = Estoque
                Item.Preco_Medio = If(Custo Is Nothing, 0D, Custo.Preco_Custo_Medio)
                Item.Ultimo_Preco = If(Custo Is Nothing, 0D, Custo.Preco_Custo)
            Next
        End Using
        _Marcados.Clear()
        Inicia_Lista_Nao_Editavel(Linhas)
    End Sub

    Private Function Linha_Da_Tabela(Tabela As Tabelas_Preco, Preco As Prod_Serv_Precos) As View_Prod_Serv_Altera_Preco
        Dim Valor = If(Preco Is Nothing, 0D, Preco.Preco)
        Return New View_Prod_Serv_Altera_Preco With {.Ordem = If(Preco Is Nothing, 0, Preco.Ordem), .Ordem_Prod_Serv = Ordem_Prod_Serv,
                                                     .Ordem_Tabela_Preco = Tabela.Ordem, .Nome_Tabela_Preco = Tabela.Nome, .Preco = Valor, .Novo_Preco = Valor}
    End Function

    ''' <summary>Marks a row to be written even when its typed price equals the stored one (e.g. a price cleared to 0).</summary>
    Public Sub Altera_Situacao_Entidade(Item As View_Prod_Serv_Altera_Preco, Situacao As Data.Entity.EntityState)
        If Situacao = Data.Entity.EntityState.Modified Then _Marcados.Add(Item) Else _Marcados.Remove(Item)
    End Sub

    ''' <summary>Writes the typed prices that changed (or were marked) into Prod_Serv_Precos; returns how many were written.</summary>
    Public Shadows Function Gravar_Lista_Sync() As Integer
        If Lista Is Nothing Then Return 0
        Dim Alterados = Lista.Cast(Of View_Prod_Serv_Altera_Preco)().Where(Function(L) L.Novo_Preco <> L.Preco OrElse _Marcados.Contains(L)).ToList()
        If Alterados.Count = 0 Then Return 0
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Item In Alterados
                Dim Tabela = Item.Ordem_Tabela_Preco
                Dim Produto = Item.Ordem_Prod_Serv
                Dim Preco = Contexto.Set(Of Prod_Serv_Precos)().FirstOrDefault(Function(P) P.Ordem_Prod_Serv = Produto AndAlso P.Ordem_Tabela_Preco = Tabela)
                If Preco Is Nothing Then
                    Preco = New Prod_Serv_Precos With {.Ordem_Prod_Serv = Produto, .Ordem_Tabela_Preco = Tabela}
                    Contexto.Set(Of Prod_Serv_Precos)().Add(Preco)
                End If
                Preco.Preco = Item.Novo_Preco
            Next
            Salvar(Contexto, False)
        End Using
        For Each Item In Alterados
            Item.Preco = Item.Novo_Preco
        Next
        _Marcados.Clear()
        Return Alterados.Count
    End Function

End Class
