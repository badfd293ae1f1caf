Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Permissoes_Movimento_Testes

    <Fact>
    Public Sub Permissao_Que_Falta_So_Pede_Liberacao_Com_Mensagem_E_Fica_Liberada()
        Dim Permissoes As New Classe_Movimento_Saidas_Permissoes_Func
        Dim Pedidos As New List(Of String)
        AddHandler Permissoes.Validar_Permissao, Sub(e)
                                                      Pedidos.Add(e.Permissao_Especifica)
                                                      e.Nova_Permissao = New Funcionarios_Conf With {.ID = e.Permissao_Especifica, .Valor_Boolean = True}
                                                  End Sub

        Assert.False(Permissoes.PODE_IMPRIMIR_TICKET())
        Assert.False(Permissoes.VENDAS_PODE_RECEBER_VENDAS(False, Nothing))
        Assert.Empty(Pedidos)

        Assert.True(Permissoes.PODE_IMPRIMIR_TICKET("Sem permissão para imprimir Ticket."))
        Assert.True(Permissoes.PODE_IMPRIMIR_TICKET())
        Assert.Equal({"PODE_IMPRIMIR_TICKET"}, Pedidos)
    End Sub

    <Fact>
    Public Sub Funcao_Protegida_Por_Senha_Pede_Um_Funcionario_So_Quando_A_Configuracao_Exige()
        Dim Permissoes As New Classe_Movimento_Saidas_Permissoes_Func
        Dim Pedidos = 0
        AddHandler Permissoes.Validar_Funcao, Sub(e)
                                                  Pedidos += 1
                                                  e.Cancelar = True
                                              End Sub

        Assert.True(Permissoes.PODE_LIBERAR_EXCLUIR_PRODUTOS(False))
        Assert.Equal(0, Pedidos)
        Assert.False(Permissoes.VENDAS_PODE_LIBERAR_LIMPAR_TELA(True))
        Assert.Equal(1, Pedidos)
    End Sub

End Class
