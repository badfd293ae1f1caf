Imports S9_Utilitarios_Dados
Imports Xunit
Imports Comparar = S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log

Public Class Log_Detalhado_Testes

    Public Class Linha_Teste
        Public Property Codigo As Integer
        Public Property Nome As String
        Public Property Inativo As Boolean
    End Class

    <Fact>
    Public Sub Descreve_So_Os_Campos_Comparados_Que_Mudaram()
        Dim Linha As New Linha_Teste With {.Codigo = 7, .Nome = "Caixa 1", .Inativo = False}
        Dim Log As New Funcoes_Util_Dados.Log_Detalhado
        Log.Registrar_Valores_Antigos(Linha)

        Linha.Nome = "Caixa Central"
        Linha.Inativo = True

        Dim Alteracoes = Log.Descrever_Alteracoes({New Comparar With {.Nome_Campo_Comparar = "Codigo", .Nome_Campo_Apresentar = "Código"},
                                                   New Comparar With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"},
                                                   New Comparar With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"},
                                                   New Comparar With {.Nome_Campo_Comparar = "Nao_Existe"}})

        Assert.Equal({"Nome: de 'Caixa 1' para 'Caixa Central'", "Inativo: de 'Não' para 'Sim'"}, Alteracoes.ToArray())
    End Sub

End Class
