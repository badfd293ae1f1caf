Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class A_Fazer_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Relatorio_A_Fazer_Com_Filtros_Exige_O_Periodo()
        Dim Relatorio As New Classe_A_Fazer_Relatorio With {.Data_Inicial = Nothing}
        Assert.Equal("Data Inicial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Pesquisa_A_Fazer(0L, True)).Nome_Campo)
        Relatorio.Data_Inicial = #2/10/2026#
        Relatorio.Data_Final = #2/1/2026#
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Pesquisa_A_Fazer(0L, True)).Nome_Campo)
    End Sub

End Class
