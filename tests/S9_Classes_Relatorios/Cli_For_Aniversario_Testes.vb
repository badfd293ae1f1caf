Imports S9_Classes
Imports Xunit

Public Class Cli_For_Aniversario_Testes

    <Fact>
    Public Sub Mes_Escolhido_Pelo_Numero_Ou_Pelo_Nome_E_Fora_Do_Ano_Nenhum()
        Assert.Equal(3, Classe_Cli_For_Aniversario.Numero_Mes("Março"))
        Assert.Equal(3, Classe_Cli_For_Aniversario.Numero_Mes("03"))
        Assert.Equal(12, Classe_Cli_For_Aniversario.Numero_Mes(12))
        Assert.Equal(0, Classe_Cli_For_Aniversario.Numero_Mes("13"))
    End Sub

End Class
