Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The price change by filters: the filters chosen (Detalhe_*, Controlador_Filtro) list the products with their
''' prices in one or two price tables (Inicializa_Controlador_Lista_Produtos); the prices typed there are written into
''' those tables by Efetivar_Precos, which raises Efetivar_Precos_Detalhe with how many prices each table got.
''' </summary>
Public Class Classe_Alteracao_Preco
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Event Efetivar_Precos_Detalhe(Qtde_Tabela As Long, Qtde_Tabela2 As Long)

    Private _Controlador_Lista_Produtos As Classe_Alteracao_Preco_Lista_Produtos

    Private Shared ReadOnly Property Conexao_Principal As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Controlador_Filtro As New Classe_Alteracao_Preco_Filtro

    Public ReadOnly Property Controlador_Lista_Produtos As Classe_Alteracao_Preco_Lista_Produtos
        Get
            Return _Controlador_Lista_Produtos
        End Get
    End Property

    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao_Principal, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the installation gives the three product searches.</summary>
    Public ReadOnly Property Campo_Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Campo_Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Campo_Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    ''' <summary>The price tables, by name; the list of the second table starts with an empty choice (none).</summary>
    Public ReadOnly Property Lista_Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            Using Contexto = S9DbContext.Conectar(Conexao_Principal, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
            End Using
        End Get
    End Property

    Public ReadOnly Property Lista_Tabelas_Preco2 As List(Of Tabelas_Preco)
        Get
            Dim Tabelas = Lista_Tabelas_Preco
            Tabelas.Insert(0, New Tabelas_Preco With {.Nome = ""})
            Return Tabelas
        End Get
    End Property

    ''' <summary>Lists the products Filtro takes (with the keys of the filters chosen) with their prices in its tables.</summary>
    Public Sub Inicializa_Controlador_Lista_Produtos(Filtro As Classe_Alteracao_Preco_Filtro)
        With Filtro
            .Ordem_Prod_Serv = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Prod_Serv) : .Ordem_Classe = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Classe) : .Ordem_Subclasse = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_SubClasse)
            .Ordem_Grupo = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Grupo) : .Ordem_Familia = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Familia) : .Ordem_Fabricante = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Fabricante)
            .Ordem_Pesquisa1 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa1) : .Ordem_Pesquisa2 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa2) : .Ordem_Pesquisa3 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa3)
            .Ordem_Fornecedor = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Fornecedor) : .Ordem_Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
        End With
        Dim Tabela1 = Filtro.Ordem_Tabela_Preco1, Tabela2 = Filtro.Ordem_Tabela_Preco2
        Dim Linhas As New List(Of View_Prod_Serv_Alteracao_Precos)
        Dim Nomes As Dictionary(Of Integer, String)
        Using Contexto = S9DbContext.Conectar(Conexao_Principal, Ambiente.Banco_Dados.Caminho_ArqID)
            Nomes = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().ToDictionary(Function(T) T.Ordem, Function(T) T.Nome)
            Dim Produtos = Filtro.Aplicar(Contexto)
            Dim Ordens = Produtos.Select(Function(P) P.Ordem)
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) (P.Ordem_Tabela_Preco = Tabela1 OrElse (Tabela2 <> 0 AndAlso P.Ordem_Tabela_Preco = Tabela2)) AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).ToList()
            Dim Da_Tabela1 = Precos.Where(Function(P) P.Ordem_Tabela_Preco = Tabela1).GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
            Dim Da_Tabela2 = Precos.Where(Function(P) P.Ordem_Tabela_Preco = Tabela2).GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
            For Each P In Produtos.ToList()
                Dim Preco1 As Decimal = 0, Preco2 As Decimal = 0
                Da_Tabela1.TryGetValue(P.Ordem, Preco1)
                If Tabela2 <> 0 Then Da_Tabela2.TryGetValue(P.Ordem, Preco2)
                Linhas.Add(New View_Prod_Serv_Alteracao_Precos With {.Ordem = P.Ordem, .Codigo = P.Codigo, .Nome = P.Nome,
                           .Preco_Tabela1_Atual = Preco1, .Preco_Tabela1 = Preco1, .Preco_Tabela2_Atual = Preco2, .Preco_Tabela2 = Preco2,
                           .Percentual_Tabela2 = Classe_Alteracao_Preco_Lista_Produtos.Calcular_Percentual(Preco1, Preco2),
                           .Codigo_Barras = P.Cod_Fornec6, .Codigo_Adicional1 = P.Cod_Fornec1, .Codigo_Adicional2 = P.Cod_Fornec2,
                           .Codigo_Adicional3 = P.Cod_Fornec3, .Codigo_Adicional4 = P.Cod_Fornec4, .Codigo_Adicional5 = P.Cod_Fornec5})
            Next
        End Using
        _Controlador_Lista_Produtos = New Classe_Alteracao_Preco_Lista_Produtos(Nomes, Linhas)
        Envia_Propriedade_Alterada("Controlador_Lista_Produtos")
    End Sub

    ''' <summary>Clears the products listed with the prices typed.</summary>
    Public Sub Limpa_Dados()
        If _Controlador_Lista_Produtos IsNot Nothing Then _Controlador_Lista_Produtos.Lista.Clear()
    End Sub

    ''' <summary>Writes the prices typed that differ from the stored ones into their tables.</summary>
    Public Async Function Efetivar_Precos() As Task
        Dim Qtde_Tabela As Long = 0, Qtde_Tabela2 As Long = 0
        Dim Lista_Produtos = _Controlador_Lista_Produtos
        If Lista_Produtos IsNot Nothing Then
            Dim Tabela1 = Controlador_Filtro.Ordem_Tabela_Preco1, Tabela2 = Controlador_Filtro.Ordem_Tabela_Preco2
            Dim Alterados1 = Lista_Produtos.Alteracoes(False)
            Dim Alterados2 = If(Tabela2 <> 0, Lista_Produtos.Alteracoes(True), New Dictionary(Of Integer, Decimal))
            Await Task.Run(Sub()
                               Using Contexto = S9DbContext.Conectar(Conexao_Principal, Ambiente.Banco_Dados.Caminho_ArqID, False)
                                   Qtde_Tabela = Gravar_Precos(Contexto, Tabela1, Alterados1)
                                   Qtde_Tabela2 = Gravar_Precos(Contexto, Tabela2, Alterados2)
                                   Contexto.SaveChanges()
                               End Using
                           End Sub)
            Lista_Produtos.Confirmar_Gravados()
        End If
        RaiseEvent Efetivar_Precos_Detalhe(Qtde_Tabela, Qtde_Tabela2)
    End Function

    Private Shared Function Gravar_Precos(Contexto As S9DbContext, Tabela As Integer, Precos As Dictionary(Of Integer, Decimal)) As Long
        If Tabela = 0 OrElse Precos.Count = 0 Then Return 0
        Dim Ordens = Precos.Keys.ToList()
        Dim Existentes = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Tabela_Preco = Tabela AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).ToList()
        For Each Item In Precos
            Dim Linha_Preco = Existentes.FirstOrDefault(Function(P) P.Ordem_Prod_Serv = Item.Key)
            If Linha_Preco Is Nothing Then
                Linha_Preco = New Prod_Serv_Precos With {.Ordem_Prod_Serv = Item.Key, .Ordem_Tabela_Preco = Tabela}
                Contexto.Set(Of Prod_Serv_Precos)().Add(Linha_Preco)
            End If
            Linha_Preco.Preco = Item.Value
        Next
        Return Precos.Count
    End Function

End Class
