Imports S9_Classes
Imports Xunit

Public Class Estoque_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Relatorio_De_Estoque_Imprime_Pelo_Saldo_Conforme_As_Opcoes()
        Dim Relatorio As New Classe_Estoque_Relatorio
        Assert.Equal({True, False, False}, {5D, 0D, -2D}.Select(Function(E) Relatorio.Imprime(E)))
        Relatorio.Imprimir_Menor_Zero = True
        Relatorio.Nao_Imprimir_Maior_Zero = True
        Assert.Equal({False, False, True}, {5D, 0D, -2D}.Select(Function(E) Relatorio.Imprime(E)))
        Relatorio.Imprimir_Menor_Zero = False
        Relatorio.Imprimir_Menor_Igual_Zero = True
        Relatorio.Atualiza_Propriedades()
        Assert.True(Relatorio.Imprimir_Menor_Zero)
        Assert.Equal({False, True, True}, {5D, 0D, -2D}.Select(Function(E) Relatorio.Imprime(E)))
    End Sub

End Class
