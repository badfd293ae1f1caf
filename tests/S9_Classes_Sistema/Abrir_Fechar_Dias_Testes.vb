Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Abrir_Fechar_Dias_Testes

    <Fact>
    Public Sub Dia_Aberto_Ou_Fechado_Exige_Filial_E_Data()
        Assert.Equal("Filial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Abrir_Fechar_Dias.Validar(0, New Date(2026, 12, 18))).Nome_Campo)
        Assert.Equal("Data", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Abrir_Fechar_Dias.Validar(3, Nothing)).Nome_Campo)
        Classe_Abrir_Fechar_Dias.Validar(3, New Date(2026, 12, 18))
    End Sub

End Class
