Imports S9_Utilitarios_Dados
Imports Xunit

Public Class Funcoes_Util_Dados_Testes

    <Fact>
    Public Sub Limpa_Codigo_Produto_Tira_Espacos_E_No_Completo_Os_Caracteres_Fora_Do_Codigo()
        Assert.Equal("ab1", Funcoes_Util_Dados.Limpa_Codigo_Produto(" a b" & vbTab & "1 "))
        Assert.Equal("ACAO-12/B", Funcoes_Util_Dados.Limpa_Codigo_Produto(" ação-12/b* ", True))
    End Sub

End Class
