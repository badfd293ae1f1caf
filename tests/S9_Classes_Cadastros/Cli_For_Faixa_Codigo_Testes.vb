Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cli_For_Faixa_Codigo_Testes

    <Fact>
    Public Sub Codigo_Fora_Da_Faixa_Do_Tipo_E_Recusado()
        Classe_Cli_For.Verificar_Faixa(1500, 1000, 1999)
        Classe_Cli_For.Verificar_Faixa(5, 0, 0)
        Classe_Cli_For.Verificar_Faixa(50000, 1000, 0)

        Assert.Equal("Código", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cli_For.Verificar_Faixa(999, 1000, 1999)).Nome_Campo)
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cli_For.Verificar_Faixa(2000, 1000, 1999))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cli_For.Verificar_Faixa(2000, 0, 1999))
    End Sub

End Class
