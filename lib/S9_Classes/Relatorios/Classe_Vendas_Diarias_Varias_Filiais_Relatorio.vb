Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Report of the daily sales of up to nine branches side by side: for each day of the period with
''' sales, the value sold (final value of the exit movements not deleted) in each branch of
''' Lista_Filiais and in all of them.
''' </summary>
Public Class Classe_Vendas_Diarias_Varias_Filiais_Relatorio
    Inherits Classe_Relatorio_Varias_Filiais

    Public Event Terminou_Pesquisa()

    ''' <summary>The days read by Pesquisar_Vendas.</summary>
    Public Property Linhas As New List(Of Linha_Vendas_Varias_Filiais)

    ''' <summary>One row per day with sales, in date order, with the value sold in each branch (by position in Filiais, the branch keys).</summary>
    Public Shared Function Montar_Dias(Vendas As IEnumerable(Of Movimento), Filiais As IList(Of Integer)) As List(Of Linha_Vendas_Varias_Filiais)
        Dim Dias As New SortedDictionary(Of Date, Linha_Vendas_Varias_Filiais)
        For Each Venda In Vendas
            Dim Coluna = Filiais.IndexOf(Venda.Ordem_Filial)
            If Coluna < 0 OrElse Not Venda.Data.HasValue Then Continue For
            Dim Linha As Linha_Vendas_Varias_Filiais = Nothing
            If Not Dias.TryGetValue(Venda.Data.Value.Date, Linha) Then
                Linha = New Linha_Vendas_Varias_Filiais With {.Data = Venda.Data.Value.Date}
                Dias(Linha.Data) = Linha
            End If
            Somar(Linha, Coluna, Venda.Preco_Final_Somado)
        Next
        Return Dias.Values.ToList()
    End Function

    ''' <summary>Reads the sales of the period in the branches of the list by day (Linhas), then raises Terminou_Pesquisa.</summary>
    Public Sub Pesquisar_Vendas()
        Validar()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Linhas = Montar_Dias(Ler_Vendas(Contexto), Filiais())
        End Using
        RaiseEvent Terminou_Pesquisa()
    End Sub

    ''' <summary>Opens the report of the days read by Pesquisar_Vendas.</summary>
    Public Sub Abrir_Relatorio()
        Relatorio.Abrir(Linhas, Novo_Modelo("Vendas Diárias em Várias Filiais", "N2", New Coluna_Relatorio With {.Campo = "Data", .Titulo = "Data", .Formato = "dd/MM/yyyy"}))
    End Sub

End Class
