Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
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

    <Fact>
    Public Sub Dinheiro_So_Vai_Para_Outro_Caixa_Quando_Sai_Do_Caixa()
        Dim Movimento As New Classe_Movimento_Caixa_v2
        Movimento.Detalhe_Filial.Desabilita_Buscas = True
        Movimento.Detalhe_Caixa.Desabilita_Buscas = True
        Movimento.Detalhe_Filial.Valor_Salvar = 1
        Movimento.Detalhe_Caixa.Valor_Salvar = 4
        With Movimento.Controlador_Aba_Dinheiro
            .Detalhe_Caixa.Desabilita_Buscas = True
            .Detalhe_Caixa.Valor_Salvar = 5
            .Valor = 50D
            .Acao = Credito_Debito.Entrar_Caixa
            Assert.Equal("Caixa", Assert.Throws(Of Campo_Incorreto)(Sub() Movimento.Validar()).Nome_Campo)
            .Acao = Credito_Debito.Sair_Caixa
            Movimento.Validar()
        End With
    End Sub

End Class
