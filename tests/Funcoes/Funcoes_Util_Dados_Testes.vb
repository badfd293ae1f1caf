Imports S9_Utilitarios_Dados
Imports Xunit

Public Class Funcoes_Util_Dados_Testes

    <Fact>
    Public Sub Limpa_Codigo_Produto_Tira_Espacos_E_No_Completo_Os_Caracteres_Fora_Do_Codigo()
        Assert.Equal("ab1", Funcoes_Util_Dados.Limpa_Codigo_Produto(" a b" & vbTab & "1 "))
        Assert.Equal("ACAO-12/B", Funcoes_Util_Dados.Limpa_Codigo_Produto(" ação-12/b* ", True))
    End Sub

    <Fact>
    Public Sub Descricao_Do_Log_Junta_Registro_Valor_E_Nivel()
        Assert.Equal("Alterou um registro [Registro 12 - Caixa 1] [Valor 10,50] [Nível Detalhado]",
                     Funcoes_Util_Dados.Descricao_Completa(Funcoes_Util_Dados.Nivel_Log.Detalhado, "Alterou um registro ", 12, "Caixa 1", 10.5D))
        Assert.Equal("Gravou [Nível Normal]", Funcoes_Util_Dados.Descricao_Completa(Funcoes_Util_Dados.Nivel_Log.Normal, "Gravou", 0, "", 0))
    End Sub

End Class
