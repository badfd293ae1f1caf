Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Contas_Receber_Recebidas_Relatorio_Testes

    <Fact>
    Public Async Function Detalhado_De_Cada_Conta_Sem_Filial_Pede_A_Filial() As Task
        Dim Controlador As New Classe_Contas_Receber_Recebidas_Relatorios(Tipo_Relatorios_Contas.Detalhado)
        Controlador.Inicializar()

        Dim Erro = Await Assert.ThrowsAsync(Of Campo_Obrigatorio_Branco)(Function() Controlador.Pesquisar_Contas())

        Assert.Equal("Filial", Erro.Nome_Campo)
    End Function

End Class
