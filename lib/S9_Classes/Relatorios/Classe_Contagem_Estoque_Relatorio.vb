Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The report of one stock count (Ordem_Contagem, titled with Descricao_Contagem): each product counted with the
''' quantity the stock held, the quantity typed and the difference (typed less held), by name or code (Ordem), all of
''' them or only those with or without a difference (Tipo), with the colour, size and edition of a grade item when
''' asked (Mostrar_Grade) and the difference valued at the cost, average cost or price table chosen (Tabela_Preco, as
''' the inventory report lists them) of the count's branch.
''' </summary>
Public Class Classe_Contagem_Estoque_Relatorio

    Public Property Ordem_Contagem As Integer
    Public Property Descricao_Contagem As String

    Public ReadOnly Property Lista_Tipos As String() = {"Todos os itens", "Itens com diferença", "Itens sem diferença"}
    Public Property Tipo As String = "Todos os itens"
    Public ReadOnly Property Lista_Ordem As String() = {"Nome", "Código"}
    Public Property Ordem As String = "Nome"
    Public ReadOnly Property Lista_Tabelas As List(Of Tabela_Preco_Inventario)
        Get
            Return Classe_Inventario_Relatorio.Tipo_Lista_Tabela_Preco
        End Get
    End Property
    Public Property Tabela_Preco As Integer = Classe_Inventario_Relatorio.Preco_Custo
    Public Property Mostrar_Grade As Boolean

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Contagem_Estoque_Relatorio)

    ''' <summary>
    ''' The lines of the items of a count, of the kind chosen, by name or code, the grade's colour, size and edition after
    ''' the name with Mostrar_Grade, and the difference valued at each product's unit value (Valores, by its Ordem).
    ''' </summary>
    Public Function Montar_Linhas(Itens As IEnumerable(Of View_Contagem_Estoque_Itens), Optional Valores As IDictionary(Of Integer, Decimal) = Nothing) As List(Of Linha_Contagem_Estoque_Relatorio)
        Dim Linhas = Itens.Select(Function(I) New Linha_Contagem_Estoque_Relatorio With {
            .Codigo = I.Codigo, .Qtde_Existente = I.Qtde_Existente, .Qtde_Digitada = I.Qtde_Digitada.GetValueOrDefault(),
            .Nome = I.Nome & If(Mostrar_Grade, String.Join("", {I.Nome_Cor, I.Nome_Tamanho, I.Nome_Edicao}.Where(Function(N) Not String.IsNullOrWhiteSpace(N)).Select(Function(N) " - " & N)), ""),
            .Diferenca = I.Qtde_Digitada.GetValueOrDefault() - I.Qtde_Existente,
            .Valor_Diferenca = (I.Qtde_Digitada.GetValueOrDefault() - I.Qtde_Existente) *
                               If(Valores IsNot Nothing AndAlso I.Ordem_Prod_Serv.HasValue AndAlso Valores.ContainsKey(I.Ordem_Prod_Serv.Value), Valores(I.Ordem_Prod_Serv.Value), 0D)}).
            Where(Function(L) Tipo = Lista_Tipos(0) OrElse (L.Diferenca <> 0) = (Tipo = Lista_Tipos(1)))
        Return If(Ordem = "Código", Linhas.OrderBy(Function(L) L.Codigo), Linhas.OrderBy(Function(L) L.Nome)).ToList()
    End Function

    ''' <summary>Reads the items of the count and opens its report.</summary>
    Public Sub Pesquisar_Contagem()
        Dim Ordem_Da_Contagem = Ordem_Contagem
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Filial = Contexto.Set(Of Contagem_Estoque)().Where(Function(C) C.Ordem = Ordem_Da_Contagem).Select(Function(C) C.Ordem_Filial).FirstOrDefault()
            Dim Valores = Classe_Inventario_Relatorio.Valores(Tabela_Preco, Filial, Contexto.Set(Of Prod_Serv_Filial)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking())
            Linhas = Montar_Linhas(Classe_Contagem_Estoque_Produtos.Itens_Da_Contagem(Contexto, Ordem_Da_Contagem), Valores)
        End Using
        Dim Layout As New Modelo_Relatorio("Contagem de Estoque - " & Descricao_Contagem)
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Produto").Coluna("Qtde_Existente", "Existente", "N3", True).
            Coluna("Qtde_Digitada", "Contado", "N3", True).Coluna("Diferenca", "Diferença", "N3", True).Coluna("Valor_Diferenca", "Valor da Diferença", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Itens", Tipo)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
