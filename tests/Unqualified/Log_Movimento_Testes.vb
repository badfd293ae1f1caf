Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Log_Movimento_Testes

    <Fact>
    Public Sub Texto_Do_Log_Leva_O_Tipo_E_A_Sequencia_Do_Movimento_Quando_Pedidos()
        Dim Saida As New Classe_Movimento_Saida_Tela_Saida With {.Linha = New Movimento With {.Sequencia = 15, .Tipo_Operacao = "V"}}
        Assert.Equal("Abriu Tela de Totais na Saída Seq.:15 Tipo Operação: V", Saida.Texto_Log("Abriu Tela de Totais", True, True))
        Assert.Equal("Limpou a Tela", Saida.Texto_Log("Limpou a Tela", False, False))
        Saida.Linha.Sequencia = 0
        Assert.Equal("Importou OS Seq.: 0 (Não gravado)", Saida.Texto_Log("Importou OS", False, True))
    End Sub

End Class
