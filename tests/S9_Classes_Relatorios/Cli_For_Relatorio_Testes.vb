Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cli_For_Relatorio_Testes

    <Fact>
    Public Sub Periodo_Dos_Que_Compraram_Vai_Inteiro_E_Sem_Data_Final_Antes_Da_Inicial()
        Dim Controlador As New Classe_Cli_For_Relatorio With {.Data_Compraram_Inicial = New Date(2026, 3, 10)}
        Assert.Equal("Data Final Compra Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)

        Controlador.Data_Compraram_Final = New Date(2026, 3, 1)
        Assert.Equal("Data Final Compra Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)

        Controlador.Data_Compraram_Final = New Date(2026, 3, 31)
        Controlador.Validar()
    End Sub

End Class
