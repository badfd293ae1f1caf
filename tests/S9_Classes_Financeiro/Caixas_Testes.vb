Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Caixas_Testes

    <Fact>
    Public Sub Sangria_Sem_Aviso_Tira_Supervisor_E_Valor_De_Alerta()
        Dim Caixas As New Classe_Caixas
        Caixas.Linha = New Caixas With {.Sangria_Envia_Supervisor = True, .Sangria_Valor_Alerta = 500D, .Ordem_Funcionario_Supervisor = 3}
        Caixas.Desmarcou_Opcoes_Envio()
        Assert.Equal(500D, Caixas.Linha.Sangria_Valor_Alerta)
        Assert.Equal(3, CInt(Caixas.Detalhe_Funcionario_Supervisor.Valor_Salvar))

        Caixas.Linha.Sangria_Envia_Supervisor = False
        Caixas.Desmarcou_Opcoes_Envio()
        Assert.Equal(0D, Caixas.Linha.Sangria_Valor_Alerta)
        Assert.Null(Caixas.Detalhe_Funcionario_Supervisor.Valor_Salvar)
    End Sub

End Class
