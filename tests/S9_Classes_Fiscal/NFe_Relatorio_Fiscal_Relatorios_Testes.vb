Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class NFe_Relatorio_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Relatorio_De_NFe_Escolhe_As_Situacoes_E_Ordena_Pelo_Numero()
        Assert.Equal("Cancelada", Classe_NFe_Relatorio.Situacao(New Movimento_Documentos_Fiscais With {.Documento_Cancelado = True, .Protocolo_Denegado = "1"}))
        Assert.Equal("Denegada", Classe_NFe_Relatorio.Situacao(New Movimento_Documentos_Fiscais With {.Protocolo_Denegado = "135"}))
        Assert.Equal("Autorizada", Classe_NFe_Relatorio.Situacao(New Movimento_Documentos_Fiscais))

        Dim Notas = {New Linha_CFe_Emitido With {.Serie = "1", .Numero = "10", .Situacao = "Autorizada", .Data = #1/2/2026#},
                     New Linha_CFe_Emitido With {.Serie = "1", .Numero = "9", .Situacao = "Cancelada", .Data = #1/3/2026#},
                     New Linha_CFe_Emitido With {.Serie = "1", .Numero = "11", .Situacao = "Denegada", .Data = #1/1/2026#}}
        Dim Relatorio As New Classe_NFe_Relatorio
        Assert.Equal({"9", "10", "11"}, Relatorio.Escolher(Notas).Select(Function(N) N.Numero))
        Relatorio.Check_Canceladas = False
        Relatorio.Ordenar_Por_Data = True
        Assert.Equal({"11", "10"}, Relatorio.Escolher(Notas).Select(Function(N) N.Numero))
        Assert.Equal("65", New Classe_NFCe_Relatorio().Modelo)
    End Sub

End Class
