Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cidades_Testes

    Private Shared Function Cidade(Nome As String, UF As String, Cod_Ibge As String) As Cidades
        Return New Cidades With {.Cidade = Nome, .UF = UF, .Cod_Ibge = Cod_Ibge}
    End Function

    <Fact>
    Public Sub Cidade_Exige_Nome_Estado_E_Codigo_Do_IBGE_Com_O_Codigo_Do_Estado()
        Classe_Cidades_Cadastro.Validar(Cidade("Campinas", "SP", "3509502"))
        Classe_Cidades_Cadastro.Validar(Cidade("Exterior", "EX", "9999999"))

        Assert.Equal("Cidade", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Cidades_Cadastro.Validar(Cidade(" ", "SP", "3509502"))).Nome_Campo)
        Assert.Equal("Estado", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Cidades_Cadastro.Validar(Cidade("Campinas", "", "3509502"))).Nome_Campo)
        Assert.Equal("Código do IBGE", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Cidades_Cadastro.Validar(Cidade("Campinas", "SP", ""))).Nome_Campo)
        Assert.Equal("Cod_Ibge_Tamanho", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cidades_Cadastro.Validar(Cidade("Campinas", "SP", "350950"))).Nome_Campo)
        Assert.Equal("Cod_Ibge_Tamanho", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cidades_Cadastro.Validar(Cidade("Campinas", "SP", "35095O2"))).Nome_Campo)
        Assert.Equal("Cod_Ibge_UF", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cidades_Cadastro.Validar(Cidade("Campinas", "RJ", "3509502"))).Nome_Campo)
    End Sub

End Class
