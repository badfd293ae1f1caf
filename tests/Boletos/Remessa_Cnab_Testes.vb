Imports JaltaRio_Boletos
Imports Xunit

Public Class Remessa_Cnab_Testes

    Private Shared Function Boleto(Nosso_Numero As String, Valor As Decimal, Pagador As String) As Boleto
        Dim Slip As New Boleto With {.Banco = Bancos.Santander}
        With Slip.Beneficiario_Info
            .Nome = "Padaria São João" : .Documento = "12.345.678/0001-90" : .Agencia = "3456" : .Conta = "13000123" : .Codigo = "275733" : .Carteira = "102"
            .Digito_Agencia = "7" : .Digito_Conta = "4"
        End With
        With Slip.Boleto_Info
            .Nosso_Numero = Nosso_Numero : .Valor_Documento = Valor : .Numero_Documento = Nosso_Numero
            .Data_Vencimento = New Date(2026, 7, 10) : .Data_Documento = New Date(2026, 6, 10)
        End With
        With Slip.Pagador_Info
            .Nome = Pagador : .Documento = "123.456.789-09" : .Endereco_Logradouro = "Rua A, 10" : .Bairro = "Centro" : .Cidade = "Niterói" : .UF = "RJ" : .Cep = "24020-000"
        End With
        Slip.Calcular_Codigo_de_Barras()
        Return Slip
    End Function

    <Fact>
    Public Sub Remessa_Registra_Cada_Boleto_No_Layout_Da_Conta_Com_Totais()
        Dim Boletos = {Boleto("725", 45.5D, "José"), Boleto("726", 100D, "Maria")}

        Dim L240 = Remessa_Cnab.Linhas(240, 3, New Date(2026, 6, 10, 9, 30, 0), Boletos)
        Assert.All(L240, Sub(L) Assert.Equal(240, L.Length))
        Assert.Equal(2 + 2 * 2 + 2, L240.Count)
        Assert.Equal({"0", "1", "3", "3", "3", "3", "5", "9"}, L240.Select(Function(L) L.Substring(7, 1)))
        Assert.Equal({New String(" "c, 9), "2", "12345678000190", "03456", "7", "000013000123", "4", " "},
                     {L240(0).Substring(8, 9), L240(0).Substring(17, 1), L240(0).Substring(18, 14), L240(0).Substring(52, 5), L240(0).Substring(57, 1),
                      L240(0).Substring(58, 12), L240(0).Substring(70, 1), L240(0).Substring(71, 1)})
        Assert.Equal({"2", "012345678000190", "0345670000130001234 "}, {L240(1).Substring(17, 1), L240(1).Substring(18, 15), L240(1).Substring(53, 20)})
        Assert.Equal("P", L240(2).Substring(13, 1))
        Assert.Equal("0000000007250", L240(2).Substring(37, 20).Trim())
        Assert.Equal("000000000004550", L240(2).Substring(85, 15))
        Assert.Equal("JOSE", L240(3).Substring(33, 40).Trim())
        Assert.Equal("000006", L240(6).Substring(17, 6))
        Assert.Equal("00000000000014550", L240(6).Substring(29, 17))
        Assert.Equal("000008", L240(7).Substring(23, 6))

        Dim L400 = Remessa_Cnab.Linhas(400, 3, New Date(2026, 6, 10), Boletos)
        Assert.All(L400, Sub(L) Assert.Equal(400, L.Length))
        Assert.Equal({"0", "1", "1", "9"}, L400.Select(Function(L) L.Substring(0, 1)))
        Assert.Equal(Boletos(1).Nosso_Numero_Completo.Substring(5), L400(2).Substring(62, 8))
        Assert.Equal("100726", L400(2).Substring(120, 6))
        Assert.Equal("0000000010000", L400(2).Substring(126, 13))
        Assert.Equal("NITEROI", L400(2).Substring(334, 15).Trim())
        Assert.Equal({"000001", "000002", "000003", "000004"}, L400.Select(Function(L) L.Substring(394, 6)))
        Assert.Equal("0000000014550", L400(3).Substring(7, 13))

        Assert.Throws(Of NotSupportedException)(Function() Remessa_Cnab.Linhas(500, 1, Date.Today, Boletos))
    End Sub

End Class
