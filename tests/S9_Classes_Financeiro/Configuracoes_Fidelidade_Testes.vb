Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Configuracoes_Fidelidade_Testes

    <Fact>
    Public Sub Gravar_Sem_Validade_Dos_Pontos_Nomeia_O_Campo_Da_Tela()
        Dim Configuracoes As New Classe_Configuracoes_Fidelidade
        Dim Erro = Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Configuracoes.Gravar())
        Assert.Equal("Tempo de validade dos pontos", Erro.Nome_Campo)
    End Sub

End Class
