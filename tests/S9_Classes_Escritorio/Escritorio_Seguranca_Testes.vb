Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Escritorio_Seguranca_Testes

    <Fact>
    Public Sub Remover_Funcionarios_De_Registro_Novo_Mantem_O_Dono()
        Dim Seguranca As New Classe_Escritorio_Seguranca(Of View_Anotacoes_Grupos, View_Anotacoes_Funcionarios)
        Dim Dono As New View_Anotacoes_Funcionarios With {.Ordem_Funcionario = 1, .Dono = True}
        Dim Outro As New View_Anotacoes_Funcionarios With {.Ordem_Funcionario = 2}
        Seguranca.Lista_Seguranca_Funcionarios.Add(Dono)
        Seguranca.Lista_Seguranca_Funcionarios.Add(Outro)
        Assert.True(Seguranca.Habilita_Remover_Funcionarios)

        Seguranca.Remove_Funcionario({Dono, Outro})

        Assert.Equal({Dono}, Seguranca.Lista_Seguranca_Funcionarios)
        Assert.False(Seguranca.Habilita_Remover_Funcionarios)
    End Sub

End Class
