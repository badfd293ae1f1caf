Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' The print of a price re-marking's review: each product with its price in the origin list, its current price in the
''' destination list and its new price.
''' </summary>
Public Class Classe_Relatorio_Remarcacao_Preco

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>The products printed last.</summary>
    Public Property Lista As New List(Of View_Prod_Serv_Remarcacao_Precos)

    ''' <summary>The review whose products are printed.</summary>
    Public Property Controlador_Lista_Produtos As Classe_Remarcacao_Preco_Lista_Produtos

    Public Sub Abrir_Relatorio_Remarcacao_Precos(Produtos As IEnumerable(Of View_Prod_Serv_Remarcacao_Precos), Tabela_Origem As String, Tabela_Destino As String)
        Lista = If(Produtos, Enumerable.Empty(Of View_Prod_Serv_Remarcacao_Precos)()).ToList()
        Dim Layout As New Modelo_Relatorio("Remarcação de Preços - " & Tabela_Origem & " para " & Tabela_Destino)
        Layout.Coluna("Codigo_Prod_Serv", "Código").Coluna("Nome_Prod_Serv", "Produto").Coluna("Preco_Origem", "Preço " & Tabela_Origem, "N2").Coluna("Preco_Atual", "Preço Atual", "N2").Coluna("Preco_Novo", "Preço Novo", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
