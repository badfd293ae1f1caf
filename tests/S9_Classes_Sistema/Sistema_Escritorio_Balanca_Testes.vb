Imports S9_Classes
Imports Xunit

Public Class Sistema_Escritorio_Balanca_Testes

    <Fact>
    Public Sub Peso_da_balanca_em_quilos_e_instavel_pede_nova_leitura()
        Assert.Equal(1.25D, Classe_Configuracoes_Balanca.Ler_Peso(ChrW(2) & "01250" & ChrW(3)))

        Dim Instavel = Assert.Throws(Of InvalidOperationException)(Function() Classe_Configuracoes_Balanca.Ler_Peso(ChrW(2) & "IIIII" & ChrW(3)))
        Assert.IsType(Of ArithmeticException)(Instavel.InnerException)

        Dim Negativo = Assert.Throws(Of InvalidOperationException)(Function() Classe_Configuracoes_Balanca.Ler_Peso(ChrW(2) & "NNNNN" & ChrW(3)))
        Assert.Null(Negativo.InnerException)

        Assert.Throws(Of InvalidOperationException)(Function() Classe_Configuracoes_Balanca.Ler_Peso("01250"))
    End Sub

End Class
