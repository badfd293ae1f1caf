Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Funcionarios_Situacoes_OS_Testes

    <Fact>
    Public Sub Uma_Situacao_De_OS_Entra_Uma_Vez_Na_Lista_Do_Funcionario_E_Sai_Pela_Sua_Ordem()
        Dim Controlador As New Classe_Funcionarios_Situacoes_OS
        Dim Aberta As New Configuracoes_Ordem_Servico_Situacoes With {.Ordem = 3, .Nome_Situacao = "Aberta"}

        Assert.Equal("", Controlador.Adiciona_Situacao(Aberta))
        Assert.Equal("A situação Aberta já está na lista.", Controlador.Adiciona_Situacao(Aberta))
        Assert.Equal("", Controlador.Adiciona_Situacao(New Configuracoes_Ordem_Servico_Situacoes With {.Ordem = 4, .Nome_Situacao = "Fechada"}))

        Controlador.Remove_Situacao(3)

        Assert.Equal({"Fechada"}, Controlador.Lista.Cast(Of View_Funcionarios_Situacoes_OS)().Select(Function(S) S.Nome_Situacao).ToArray())
    End Sub

End Class
