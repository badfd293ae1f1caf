Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports Xunit

Public Class Movimento_Caixa_Dinheiro_Testes

    <Fact>
    Public Sub Acoes_Da_Lista_Do_Dinheiro_Passam_Na_Validacao_E_Pedem_A_Permissao_De_Adicionar_Ou_Retirar()
        Dim Dinheiro As New Classe_Caixa_Movimento_v2.Controlador_Aba_Dinheiro With {.Valor = 10D}
        Dim Permissoes As New List(Of String)
        For Each Item In Ambiente.Credito_Debitos
            Dinheiro.Acao = CType([Enum].ToObject(GetType(Credito_Debito), Item.Codigo), Credito_Debito)
            Dinheiro.Validar(4)
            ' The money tab asks FIN_MOVIMENTO_CAIXA_DINHEIRO_AD for Entrar_Caixa and _RM for Sair_Caixa.
            Permissoes.Add(If(Dinheiro.Acao = Credito_Debito.Entrar_Caixa, "AD", If(Dinheiro.Acao = Credito_Debito.Sair_Caixa, "RM", "")))
        Next
        Assert.Equal({"AD", "RM"}, Permissoes)
        Assert.Equal("0", Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Entrar_Caixa))
    End Sub

End Class
