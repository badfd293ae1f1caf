Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Retorno_Entrega_Testes

    <Fact>
    Public Sub Retorno_Pede_Data_E_Recebedor_Das_Notas_Entregues()
        Dim Entregue As New View_Movimento_Entrega With {.Sequencia = 1, .Entregue_Para = "Maria"}
        Dim Nao_Entregue As New View_Movimento_Entrega With {.Sequencia = 2, .Motivo = "Cliente ausente"}
        Classe_Transporte_Retorno_Entrega.Validar(Date.Today, {Entregue, Nao_Entregue})
        Classe_Transporte_Retorno_Entrega.Validar(Nothing, {Nao_Entregue})

        Assert.Equal("Data da Entrega", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Transporte_Retorno_Entrega.Validar(Nothing, {Entregue})).Nome_Campo)
        Dim Sem_Recebedor As New View_Movimento_Entrega With {.Sequencia = 3}
        Assert.Equal("Entregue Para", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Transporte_Retorno_Entrega.Validar(Date.Today, {Entregue, Sem_Recebedor})).Nome_Campo)
    End Sub

End Class
