Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Report of the sales of up to nine branches side by side: for each product or service sold in
''' the period (exit movements not deleted), the quantity or the value (Tipo) sold in each branch
''' of Lista_Filiais and in all of them.
''' </summary>
Public Class Classe_Vendas_Varias_Filiais_Relatorio
    Inherits Classe_Relatorio_Varias_Filiais

    Public Enum Tipos
        Quantidade
        Valor
    End Enum

    Private _Tipo As Tipos = Tipos.Quantidade
    Private _Servicos As Boolean
    Private _Linhas As New List(Of Linha_Vendas_Varias_Filiais)

    Public Event Terminou_Busca()

    Public ReadOnly Property Lista_Tipos As Tipos() = {Tipos.Quantidade, Tipos.Valor}

    ''' <summary>Whether the columns show quantities or values sold.</summary>
    Public Property Tipo As Tipos
        Get
            Return _Tipo
        End Get
        Set(value As Tipos)
            SetProperty(_Tipo, value)
        End Set
    End Property

    ''' <summary>Whether services are listed with the products.</summary>
    Public Property Servicos As Boolean
        Get
            Return _Servicos
        End Get
        Set(value As Boolean)
            SetProperty(_Servicos, value)
        End Set
    End Property

    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>The rows read by Pesquisar_Vendas.</summary>
    Public ReadOnly Property Linhas As List(Of Linha_Vendas_Varias_Filiais)
        Get
            Return _Linhas
        End Get
    End Property

    ''' <summary>
    ''' One row per item code sold, in name order, with what was sold in each branch (by position in
    ''' Filiais, the branch keys) and the total. Vendas are the sales, Itens their items; deleted
    ''' items are left out, and services unless Servicos.
    ''' </summary>
    Public Function Montar_Linhas(Vendas As IEnumerable(Of Movimento), Itens As IEnumerable(Of View_Movimento_Prod_Serv), Filiais As IList(Of Integer)) As List(Of Linha_Vendas_Varias_Filiais)
        Dim Filial_Da_Venda = Vendas.ToDictionary(Function(V) V.Ordem, Function(V) V.Ordem_Filial)
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Dim Linhas As New Dictionary(Of String, Linha_Vendas_Varias_Filiais)
        For Each Item In Itens.Where(Function(I) Not I.Linha_Excluida AndAlso (Servicos OrElse I.Tipo <> Servico) AndAlso Filial_Da_Venda.ContainsKey(I.Ordem_Movimento))
            Dim Coluna = Filiais.IndexOf(Filial_Da_Venda(Item.Ordem_Movimento))
            If Coluna < 0 Then Continue For
            Dim Linha As Linha_Vendas_Varias_Filiais = Nothing
            If Not Linhas.TryGetValue(Item.Codigo, Linha) Then
                Linha = New Linha_Vendas_Varias_Filiais With {.Codigo = Item.Codigo, .Nome = Item.Nome}
                Linhas(Item.Codigo) = Linha
            End If
            Somar(Linha, Coluna, If(Tipo = Tipos.Quantidade, Item.Quantidade, Item.Preco_Total_Com_Desconto))
        Next
        Return Linhas.Values.OrderBy(Function(L) L.Nome).ToList()
    End Function

    ''' <summary>Reads the sales of the period in the branches of the list (Linhas), then raises Terminou_Busca.</summary>
    Public Sub Pesquisar_Vendas()
        Validar()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Vendas = Ler_Vendas(Contexto)
            Dim Ordens = Vendas.Select(Function(V) V.Ordem).ToList()
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().Where(Function(I) Ordens.Contains(I.Ordem_Movimento)).ToList()
            _Linhas = Montar_Linhas(Vendas, Itens, Filiais())
            Dim Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), _Linhas.Select(Function(L) L.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
            For Each Linha In _Linhas
                Linha.Codigo = Codigo(Linha.Codigo)
            Next
        End Using
        RaiseEvent Terminou_Busca()
    End Sub

    ''' <summary>The layout: one column per branch of the list, all summed.</summary>
    Public Function Modelo() As Modelo_Relatorio
        Return Novo_Modelo("Vendas em Várias Filiais - " & If(Tipo = Tipos.Quantidade, "Quantidade", "Valor"), If(Tipo = Tipos.Quantidade, "N3", "N2"),
                           New Coluna_Relatorio With {.Campo = "Codigo", .Titulo = "Código"}, New Coluna_Relatorio With {.Campo = "Nome", .Titulo = "Nome"})
    End Function

    ''' <summary>Opens the report of the rows read by Pesquisar_Vendas.</summary>
    Public Sub Abrir_Relatorio()
        Relatorio.Abrir(Linhas, Modelo())
    End Sub

End Class
