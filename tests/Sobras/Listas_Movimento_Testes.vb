Imports Xunit
Imports S9_Ambiente.Enumerador.Listas

Public Class Listas_Movimento_Testes

    Private Shared Function Indicadores(Modelo As String) As Integer()
        ' The same filter the sale screens apply to the indicator list for the note's model.
        Return (From C In Movimento.Lista_Tipo_Indicador_Presencial_Nota
                Where C.Adicional.ToString.Contains(Modelo)
                Select CInt(C.Codigo)).ToArray()
    End Function

    <Fact>
    Public Sub Indicadores_Presenciais_Seguem_O_Modelo_Da_Nota()
        Assert.Equal({1, 4}, Indicadores("65"))
        Assert.Equal({0, 1, 2}, Indicadores("55"))
        Assert.Equal({0, 1, 2, 4}, Indicadores(""))
    End Sub

    <Fact>
    Public Sub Fora_Da_Venda_Nao_Se_Oferecem_Modelos_Do_Consumidor()
        Dim Modelos = (From C In Movimento.Lista_Tipo_Modelo_Nota Where C.Adicional <> 0 Select CInt(C.Codigo)).ToArray()
        Assert.Equal({0, 1, 4, 55}, Modelos)
    End Sub

End Class
