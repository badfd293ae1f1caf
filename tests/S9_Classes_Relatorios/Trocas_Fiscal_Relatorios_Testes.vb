Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Trocas_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Relatorio_De_Trocas_Exige_A_Filial_E_O_Periodo()
        Dim Relatorio As New Classe_Trocas_Relatorios
        Assert.Equal("Filial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Salvar = 1
        Relatorio.Data_Inicial = Nothing
        Assert.Equal("Data Inicial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
        Relatorio.Data_Inicial = #2/10/2026#
        Relatorio.Data_Final = #2/1/2026#
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
    End Sub

End Class
