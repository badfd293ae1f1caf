Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Emails_Enviados_Testes

    <Fact>
    Public Sub Apagar_Por_Funcionario_Pede_O_Funcionario()
        Dim Emails As New Classe_Emails_Enviados
        Emails.Controlador_Filtro.Apagar_Por_Funcionario = True

        Assert.Equal("Funcionário", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Emails.Valida_Dados_Apagar_Criterios()).Nome_Campo)
    End Sub

End Class
