Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The report of one stock count (Ordem_Contagem, titled with Descricao_Contagem): each product counted with the
''' quantity the stock held, the quantity typed and the difference (typed less held), by name.
''' </summary>
Public Class Classe_Contagem_Estoque_Relatorio

    Public Property Ordem_Contagem As Integer
    Public Property Descricao_Contagem As String

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Contagem_Estoque_Relatorio)

    ''' <summary>The lines of the items of a count, by name.</summary>
    Public Shared Function Montar_Linhas(Itens As IEnumerable(Of View_Contagem_Estoque_Itens)) As List(Of Linha_Contagem_Estoque_Relatorio)
        Return Itens.OrderBy(Function(I) I.Nome).
            Select(Function(I) New Linha_Contagem_Estoque_Relatorio With {.Codigo = I.Codigo, .Nome = I.Nome, .Qtde_Existente = I.Qtde_Existente,
                                                                          .Qtde_Digitada = I.Qtde_Digitada.GetValueOrDefault(), .Diferenca = I.Qtde_Digitada.GetValueOrDefault() - I.Qtde_Existente}).ToList()
    End Function

    ''' <summary>Reads the items of the count and opens its report.</summary>
    Public Sub Pesquisar_Contagem()
        Dim Ordem = Ordem_Contagem
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Linhas = Montar_Linhas(Classe_Contagem_Estoque_Produtos.Itens_Da_Contagem(Contexto, Ordem))
        End Using
        Dim Layout As New Modelo_Relatorio("Contagem de Estoque - " & Descricao_Contagem)
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Produto").Coluna("Qtde_Existente", "Existente", "N3", True).
            Coluna("Qtde_Digitada", "Contado", "N3", True).Coluna("Diferenca", "Diferença", "N3", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
