Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Ordem_Servico_Entrega_Testes

    <Fact>
    Public Sub Entrega_Da_OS_Exige_Data_Recebedor_E_Funcionario()
        Dim Hoje As Date? = Date.Today
        Assert.Equal("Data Entrega", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Saida_Tela_Ordem_Servico_Manutencao.Validar_Entrega(Nothing, "Ana", 3)).Nome_Campo)
        Assert.Equal("Entregue Para", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Saida_Tela_Ordem_Servico_Manutencao.Validar_Entrega(Hoje, " ", 3)).Nome_Campo)
        Assert.Equal("Entregue Por", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Saida_Tela_Ordem_Servico_Manutencao.Validar_Entrega(Hoje, "Ana", 0)).Nome_Campo)
        Classe_Saida_Tela_Ordem_Servico_Manutencao.Validar_Entrega(Hoje, "Ana", 3)
    End Sub

End Class
