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

    <Fact>
    Public Sub Gravar_Logo_Apos_O_Codigo_Compara_A_Busca_Do_Codigo_Repetido_Com_Vazio()
        ' As the general tab does when Gravar takes the focus from the code: a free code gives "" (saved), another register's its name (loaded).
        Dim Livre As Boolean, Repetido As String = ""
        Consultas_Traduzidas_Testes.Servidor(Sub() Livre = New Classe_Caixas().Busca_Codigo_Repetido(5) = "")
        Consultas_Traduzidas_Testes.Servidor(Sub() Repetido = New Classe_Caixas().Busca_Codigo_Repetido(5),
                                             New Dictionary(Of String, IEnumerable) From {{"Caixas", {New Caixas With {.Ordem = 1, .Codigo = "5", .Nome = "Caixa 5"}}}})
        Assert.True(Livre)
        Assert.Equal("Caixa 5", Repetido)
    End Sub

End Class
