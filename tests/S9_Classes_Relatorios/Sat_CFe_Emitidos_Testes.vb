Imports S9_Classes
Imports Xunit

Public Class Sat_CFe_Emitidos_Testes

    Private Shared Function CFe(Dia As Integer, Numero As String, Situacao As String, Valor As Decimal) As Linha_CFe_Emitido
        Return New Linha_CFe_Emitido With {.Data = New Date(2026, 3, Dia, 9, 0, 0), .Numero = Numero, .Situacao = Situacao, .Valor = Valor}
    End Function

    <Fact>
    Public Sub CFe_Emitidos_Deixam_Fora_A_Situacao_Marcada_E_Somam_Por_Dia()
        Dim Lidos = {CFe(2, "3", "Autorizado", 5D), CFe(1, "1", "Autorizado", 10D), CFe(1, "2", "Cancelado", 7D)}

        Dim Autorizados = Classe_Relatorio_Sat_CFe_Emitidos.Montar_Linhas(Lidos, Listas_Relatorio_Sat_CFe_Emitidos.Por_Documento, True, False)
        Assert.Equal({"1", "3"}, Autorizados.Select(Function(L) L.Numero))

        Dim Por_Dia = Classe_Relatorio_Sat_CFe_Emitidos.Montar_Linhas(Lidos, Listas_Relatorio_Sat_CFe_Emitidos.Por_Dia, False, False)
        Assert.Equal({"01/03/2026", "02/03/2026"}, Por_Dia.Select(Function(L) L.Periodo))
        Assert.Equal({2, 1}, Por_Dia.Select(Function(L) L.Quantidade))
        Assert.Equal({17D, 5D}, Por_Dia.Select(Function(L) L.Valor))
    End Sub

End Class
