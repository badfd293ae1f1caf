Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The simplified selling-price calculation: for the active products of the filters (product, class, subclass,
''' group, family, supplier, the three searches, maker) that have a price in the original list, the selling price is
''' that price plus the product's profit share (Prod_Serv.Perc_Lucro), rounded as chosen, written into the destination
''' list. Terminou_Calculo tells how many prices were written.
''' </summary>
Public Class Classe_Calculo_Preco_Venda_Simplificado
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Event Terminou_Calculo(Qtde As Long)

    Private Shared ReadOnly Property Conexao_Principal As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Controlador_Filtro As New Classe_Calculo_Preco_Venda_Filtro

    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao_Principal, "Codigo", "Nome", "Ordem")

    ''' <summary>The price lists to choose the original and the destination from: each list's Ordem, shown by its name.</summary>
    Public ReadOnly Property Tabelas_Preco As List(Of Opcao_Ordem_Detalhe(Of Integer))
        Get
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList().
                    Select(Function(T) New Opcao_Ordem_Detalhe(Of Integer)(T.Ordem, T.Nome)).ToList()
            End Using
        End Get
    End Property

    ''' <summary>The amounts the new prices can be rounded to, each shown as an amount (0,05).</summary>
    Public ReadOnly Property Valores_Arredondar_Tabela_Preco As New List(Of Opcao_Ordem_Detalhe(Of Decimal))(
        {0.01D, 0.05D, 0.1D, 0.5D, 1D}.Select(Function(V) New Opcao_Ordem_Detalhe(Of Decimal)(V, V.ToString("N2", Globalization.CultureInfo.GetCultureInfo("pt-BR")))))

    ''' <summary>The filters chosen, as keys (0 when none).</summary>
    Public Function Filtros() As Filtro_Produtos_Preco
        Return New Filtro_Produtos_Preco With {
            .Ordem_Prod_Serv = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Prod_Serv), .Ordem_Classe = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Classe), .Ordem_Subclasse = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_SubClasse),
            .Ordem_Grupo = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Grupo), .Ordem_Familia = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Familia), .Ordem_Pesquisa1 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa1),
            .Ordem_Pesquisa2 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa2), .Ordem_Pesquisa3 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa3), .Ordem_Fornecedor = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Fornecedor),
            .Ordem_Fabricante = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Fabricante)}
    End Function

    ''' <summary>
    ''' Writes the selling prices of the products filtered into the destination list; raises Terminou_Calculo with how
    ''' many were written (none while a list is not chosen).
    ''' </summary>
    Public Sub Calcula_Preco_Venda()
        Dim Qtde As Long = 0
        Dim Origem = Controlador_Filtro.Ordem_Tabela_Preco_Original, Destino = Controlador_Filtro.Ordem_Tabela_Preco_Destino
        If Origem <> 0 AndAlso Destino <> 0 AndAlso Origem <> Destino Then
            Controlador_Filtro.Calculando = True
            Try
                Dim Filtro = Filtros()
                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
                    Dim Produtos = Filtro.Aplicar(Contexto).Select(Function(P) New With {P.Ordem, P.Perc_Lucro}).ToList()
                    Dim Ordens = Produtos.Select(Function(P) P.Ordem).ToList()
                    Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) (P.Ordem_Tabela_Preco = Origem OrElse P.Ordem_Tabela_Preco = Destino) AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).ToList()
                    Dim Da_Origem = Precos.Where(Function(P) P.Ordem_Tabela_Preco = Origem).GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
                    Dim Do_Destino = Precos.Where(Function(P) P.Ordem_Tabela_Preco = Destino).GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First())
                    For Each P In Produtos
                        Dim Preco_Origem As Decimal
                        If Not Da_Origem.TryGetValue(P.Ordem, Preco_Origem) OrElse Preco_Origem <= 0 Then Continue For
                        Dim Linha_Preco As Prod_Serv_Precos = Nothing
                        If Not Do_Destino.TryGetValue(P.Ordem, Linha_Preco) Then
                            Linha_Preco = New Prod_Serv_Precos With {.Ordem_Prod_Serv = P.Ordem, .Ordem_Tabela_Preco = Destino}
                            Contexto.Set(Of Prod_Serv_Precos)().Add(Linha_Preco)
                        End If
                        Linha_Preco.Preco = Preco_Venda(Preco_Origem, P.Perc_Lucro, Controlador_Filtro)
                        Qtde += 1
                    Next
                    Contexto.SaveChanges()
                End Using
            Finally
                Controlador_Filtro.Calculando = False
            End Try
        End If
        RaiseEvent Terminou_Calculo(Qtde)
    End Sub

    ''' <summary>The selling price of a product: the original price plus the profit share, rounded as Filtro says.</summary>
    Public Shared Function Preco_Venda(Preco_Origem As Decimal, Perc_Lucro As Decimal, Filtro As Classe_Calculo_Preco_Venda_Filtro) As Decimal
        Return Math.Max(0D, Filtro.Arredondar(Preco_Origem * (1D + Perc_Lucro / 100D)))
    End Function

End Class
