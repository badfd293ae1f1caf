Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Configuracao.Saida
Imports S9_Classe_Dados
Imports Xunit

''' <summary>
''' The operations register keeps one code per moment of effecting stock and money (its Avançado tab), the exit
''' settings one per moment of the shortcut screen; the movement screens compare them under other names of the
''' same moment.
''' </summary>
Public Class Operacoes_Momentos_Testes

    <Fact>
    Public Sub Momento_Gravado_No_Cadastro_E_O_Que_As_Telas_De_Movimento_Leem()
        ' "Estoque ao gravar" and "Financeiro ao gravar", as the register stores them.
        Dim Operacao As New Operacoes With {
            .Momento_Efetiva_Estoque = CDec(Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Estoque.No_Gravar)),
            .Momento_Efetiva_Financeiro = CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Financeiro.Ao_Gravar))}
        ' The sale screen effects the stock and prepares the payment on saving.
        Assert.True(Operacao.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Estoque.Efetiva_Ao_Gravar))
        Assert.True(Operacao.Momento_Efetiva_Financeiro = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Financeiro.Sim))

        ' "Estoque na expedição": the screens that take series and lots at dispatch read it under four names.
        Operacao.Momento_Efetiva_Estoque = CDec(Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Estoque.Na_Expedicao))
        For Each Nome In {Operacao_Momento_Efetiva_Estoque.Sempre, Operacao_Momento_Efetiva_Estoque.EFETIVAR,
                          Operacao_Momento_Efetiva_Estoque.No_Fechamento, Operacao_Momento_Efetiva_Estoque.Confirmado_Entrega}
            Assert.True(Operacao.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Nome))
        Next
        Assert.False(Operacao.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Estoque.NA_ENTREGA))
        Assert.False(Operacao.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Estoque.Manual))

        ' The shortcut screen: the sale screen and the market layout read the same two moments by other names.
        Assert.Equal(Ex_Enumeradores.Ler_Codigo(Momento_Exibir_Tela_Atalho.Exibir_Apos_Efetivar_Financeiro), Ex_Enumeradores.Ler_Codigo(Momento_Exibir_Tela_Atalho.Sem_Exibir))
        Assert.Equal(Ex_Enumeradores.Ler_Codigo(Momento_Exibir_Tela_Atalho.Gravar), Ex_Enumeradores.Ler_Codigo(Momento_Exibir_Tela_Atalho.Exibir_Apos_Receber))
        Assert.NotEqual(Ex_Enumeradores.Ler_Codigo(Momento_Exibir_Tela_Atalho.Gravar), Ex_Enumeradores.Ler_Codigo(Momento_Exibir_Tela_Atalho.Nunca))
    End Sub

End Class
