Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Demonstrativo_Periodos_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Demonstrativo_Por_Periodos_Junta_Ate_Seis_Periodos_De_Meses_Inteiros()
        Dim Relatorio As New Classe_Demonstrativo_Resultado_Periodo_Relatorio
        Relatorio.Detalhe_Filial.Valor_Salvar = 1
        Assert.Equal("Datas", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
        Relatorio.DataI = #3/15/2026#
        Relatorio.DataF = #2/10/2026#
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Adicionar_Periodo()).Nome_Campo)
        Relatorio.DataF = #5/10/2026#
        Relatorio.Adicionar_Periodo()
        Assert.Equal(#3/1/2026#, Relatorio.Periodos(0).DataI)
        Assert.Equal("03/2026 a 05/2026", Relatorio.Periodos(0).ToString())
        For i = 2 To 6
            Relatorio.Adicionar_Periodo()
        Next
        Assert.Throws(Of InvalidOperationException)(Sub() Relatorio.Adicionar_Periodo())
        Relatorio.Remover_Periodo(Relatorio.Periodos.Take(5))
        Assert.Single(Relatorio.Periodos)
    End Sub

End Class
