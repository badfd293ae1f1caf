Imports S9_Classes
Imports Xunit

Public Class Pastas_Mensagens_Testes

    <Fact>
    Public Sub Pasta_Do_Funcionario_Nao_Toma_O_Nome_De_Uma_Pasta_Do_Sistema()
        Assert.True(Classe_Funcionarios_Pastas_Mensagens.Nome_Reservado("Lixeira"))
        Assert.True(Classe_Funcionarios_Pastas_Mensagens.Nome_Reservado(" enviadas "))
        Assert.True(Classe_Funcionarios_Pastas_Mensagens.Nome_Reservado("Minhas Pastas"))
        Assert.False(Classe_Funcionarios_Pastas_Mensagens.Nome_Reservado("Fornecedores"))
    End Sub

End Class
