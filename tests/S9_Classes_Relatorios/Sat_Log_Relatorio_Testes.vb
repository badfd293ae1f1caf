Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Sat_Log_Relatorio_Testes

    <Fact>
    Public Sub Periodo_Inteiro_E_Data_Final_Nao_Antes_Da_Inicial()
        Dim Controlador As New Classe_Relatorio_Sat_Log With {.Data_Inicial = New Date(2026, 5, 10), .Data_Final = Nothing}
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)

        Controlador.Data_Final = New Date(2026, 5, 9)
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar()).Nome_Campo)
    End Sub

End Class
