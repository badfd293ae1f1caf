Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class A_Fazer_Testes

    <Fact>
    Public Sub Item_A_Fazer_Sem_Area_Nao_E_Gravado()
        Dim A_Fazer As New Classe_A_Fazer With {.Linha = New A_Fazer With {.Titulo = "Ligar para o banco"}}

        Assert.Equal("Área", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() A_Fazer.Gravar_Linha()).Nome_Campo)
    End Sub

End Class
