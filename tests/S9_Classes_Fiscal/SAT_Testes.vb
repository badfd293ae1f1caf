Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class SAT_Testes

    <Fact>
    Public Sub Venda_Para_O_SAT_Tem_Total_E_Documento_Valido()
        Assert.True(Classe_Movimento_SAT.Documento_Valido("52998224725"))
        Assert.True(Classe_Movimento_SAT.Documento_Valido("11222333000181"))
        Assert.False(Classe_Movimento_SAT.Documento_Valido("52998224724"))
        Assert.False(Classe_Movimento_SAT.Documento_Valido("11111111111"))

        Dim Venda As New Movimento With {.Preco_Final_Somado = 0}
        Assert.Equal("Valor Total", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_SAT.Valida_Movimento_SAT(Venda)).Nome_Campo)
        Venda.Preco_Final_Somado = 10
        Venda.NFCE_Cupom_Documento_Cliente = "529.982.247-24"
        Assert.Equal("CPF/CNPJ do Consumidor", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_SAT.Valida_Movimento_SAT(Venda)).Nome_Campo)
        Venda.NFCE_Cupom_Documento_Cliente = "529.982.247-25"
        Classe_Movimento_SAT.Valida_Movimento_SAT(Venda)
    End Sub

    <Fact>
    Public Sub Erros_Do_Envio_Sao_Os_Da_Resposta_Com_Erro_Do_SAT()
        Dim SAT As New Classe_Movimento_SAT(Nothing)
        Assert.Empty(SAT.Erros)
        SAT.Retorno_SAT = New Classe_Movimento_SAT.Retorno With {.Codigo = "07001", .Mensagem = "Código de ativação inválido", .houveErro = True}
        Assert.Equal({"07001 - Código de ativação inválido"}, SAT.Erros)
    End Sub

    <Fact>
    Public Sub Troca_Do_Codigo_De_Ativacao_Confere_Os_Codigos()
        Dim Troca As New Classe_SAT_Trocar_Codigo_Ativacao With {.Codigo_Ativacao = "12345678"}
        Assert.Equal("Novo Codigo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Troca.Validar()).Nome_Campo)
        Troca.Novo_Codigo_Ativacao = "curto"
        Troca.Confirma_Codigo_Ativacao = "curto"
        Assert.Equal("Novo Codigo", Assert.Throws(Of Campo_Incorreto)(Sub() Troca.Validar()).Nome_Campo)
        Troca.Novo_Codigo_Ativacao = "novocodigo1"
        Assert.Equal("Confirma Codigo", Assert.Throws(Of Campo_Incorreto)(Sub() Troca.Validar()).Nome_Campo)
        Troca.Confirma_Codigo_Ativacao = "novocodigo1"
        Troca.Validar()
    End Sub

    <Fact>
    Public Sub Teste_Fim_A_Fim_Le_Codigos_Data_E_Chave_Da_Resposta()
        Dim Teste As New Classe_SAT_Teste_Fim_a_Fim
        Teste.Ler_Resposta("123|09000|Emitido com sucesso|0000|Autorizado||20261219083015|000123|CFe35261211222333000181590000000000011234567890")
        Assert.Equal("09000", Teste.Codigo_Mensagem_Retorno)
        Assert.Equal("Autorizado", Teste.Mensagem_SEFAZ)
        Assert.Equal("19/12/2026 08:30:15", Teste.Data)
        Assert.Equal("CFe35261211222333000181590000000000011234567890", Teste.Chave_Consulta)
        Assert.Contains("<CNPJ>11222333000181</CNPJ>", Classe_SAT_Teste_Fim_a_Fim.XML_Teste("", "11.222.333/0001-81", ""))
    End Sub

End Class
