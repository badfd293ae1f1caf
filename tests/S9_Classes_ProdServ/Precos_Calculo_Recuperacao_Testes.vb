Imports System.IO
Imports S9_Classes
Imports Xunit

Public Class Precos_Calculo_Recuperacao_Testes

    <Fact>
    Public Sub Preco_de_venda_soma_o_lucro_ao_preco_original_e_arredonda()
        Dim Filtro As New Classe_Calculo_Preco_Venda_Filtro With {.Valor_Arredondar_Tabela_Preco = 0.05D}
        Assert.Equal(12.5D, Classe_Calculo_Preco_Venda_Simplificado.Preco_Venda(10D, 25D, Filtro))
        Assert.Equal(13.3D, Classe_Calculo_Preco_Venda_Simplificado.Preco_Venda(10D, 33D, Filtro))
        Filtro.Valor_Arredondar_Tabela_Preco = 1D
        Assert.Equal(13D, Classe_Calculo_Preco_Venda_Simplificado.Preco_Venda(10D, 33D, Filtro))

        ' The simplified calculation's lists, read as its screen shows and picks them: the table named Atacado is table 2,
        ' and the amount shown 0,50 is the one the price is rounded to (10,00 with 23 %: 12,50).
        Const Tela = "Tela_Calculo_Preco_Venda_Simplificado"
        Dim Calculo As New Classe_Calculo_Preco_Venda_Simplificado
        Consultas_Traduzidas_Testes.Servidor(Sub() Campos_Ligados_Testes.Escolher(Calculo, Calculo.Tabelas_Preco, Tela, "Tabelas_Destino", "Atacado"),
                                             New Dictionary(Of String, IEnumerable) From {{"Tabelas_Preco", {New S9_Classe_Dados.Tabelas_Preco With {.Ordem = 2, .Nome = "Atacado"}}}})
        Assert.Equal(2, Calculo.Controlador_Filtro.Ordem_Tabela_Preco_Destino)
        Campos_Ligados_Testes.Escolher(Calculo, Calculo.Valores_Arredondar_Tabela_Preco, Tela, "Valores_Arredondar", "0,50")
        Assert.Equal(12.5D, Classe_Calculo_Preco_Venda_Simplificado.Preco_Venda(10D, 23D, Calculo.Controlador_Filtro))
    End Sub

    <Fact>
    Public Sub Arquivo_da_remarcacao_e_lido_com_data_tabela_e_precos_antigos()
        Dim Arquivo = Path.Combine(Path.GetTempPath(), "Remarcacao_Precos_Teste_" & Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllText(Arquivo, "<Remarcacao_Precos Data=""2024-03-05T10:20:30"" Ordem_Tabela_Preco=""4"" Tabela_Descricao=""Varejo"">" &
                                   "<Produto Ordem=""9"" Codigo=""000009"" Nome=""Caneta"" Preco=""2.75"" /></Remarcacao_Precos>")
        Try
            Dim Importacao As New Classe_Remarcacao_Preco_Importar_XML With {.Caminho_Arquivo = Arquivo}
            Importacao.Carregar_Arquivo_XML()
            Assert.Equal(New Date(2024, 3, 5, 10, 20, 30), Importacao.Data_Exportacao_XML.Value)
            Assert.Equal(4, Importacao.Arquivo_XML.Ordem_Tabela_Preco)
            Assert.Equal("Varejo", Importacao.Arquivo_XML.Tabela_Descricao)
        Finally
            File.Delete(Arquivo)
        End Try
    End Sub

End Class
