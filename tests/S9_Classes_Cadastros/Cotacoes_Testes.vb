Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cotacoes_Testes

    <Fact>
    Public Sub Cotacao_Exige_Moeda_Data_E_Valor_Acima_De_Zero()
        Classe_Cotacoes.Validar(New Cotacoes With {.Ordem_Moeda = 2, .Data = #2026-12-18#, .Cotacao = 5.4321D})

        Assert.Equal("Moeda", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Cotacoes.Validar(New Cotacoes With {.Data = #2026-12-18#, .Cotacao = 1D})).Nome_Campo)
        Assert.Equal("Data", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Cotacoes.Validar(New Cotacoes With {.Ordem_Moeda = 2, .Cotacao = 1D})).Nome_Campo)
        Assert.Equal("Cotação", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cotacoes.Validar(New Cotacoes With {.Ordem_Moeda = 2, .Data = #2026-12-18#, .Cotacao = 0D})).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Cotacao_E_Digitada_E_Guardada_Com_Quatro_Casas()
        ' Quotes of 5,1234 and 6,0001 keep what was typed, as the quotes report prints them (N4).
        Assert.Contains("Casas_Decimais=""4"" Valor=""{Binding Linha.Cotacao}""", Campos_Ligados_Testes.Fonte("Tela_Cotacoes.xaml"))
        Assert.Matches("create table \[dbo\]\.\[Cotacoes\] \([^;]*\[Cotacao\] \[decimal\]\(18, 4\)", Sem_Servidor.Esquema)
    End Sub

End Class
