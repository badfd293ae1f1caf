Imports JaltaRio_Boletos
Imports Xunit

Public Class Boleto_Testes

    <Fact>
    Public Sub Santander_gera_nosso_numero_codigo_de_barras_e_linha_digitavel()
        Dim Gerador As New Classe_Gerar_Boletos
        Gerador.Banco_Selecionado = Bancos.Santander
        Gerador.Boleto.Beneficiario_Info.Carteira = "102"
        Gerador.Boleto.Beneficiario_Info.Codigo = "275733"
        Gerador.Boleto.Boleto_Info.Valor_Documento = 45.5D
        Gerador.Boleto.Boleto_Info.Nosso_Numero = "725"
        Gerador.Boleto.Boleto_Info.Data_Vencimento = New Date(2014, 5, 9)

        Gerador.Boleto.Calcular_Codigo_de_Barras()

        Assert.Equal("0000000007250", Gerador.Boleto.Nosso_Numero_Completo)
        Assert.Equal("03399605800000045509027573300000000072500102", Gerador.Boleto.Codigo_Barras)
        Assert.Equal("03399.02751 73300.000004 00725.001028 9 60580000004550", Gerador.Boleto.Linha_Digitavel)

        Gerador.Adicionar_Boleto()
        Assert.Single(Gerador.Lista_Boletos)
        Assert.NotSame(Gerador.Lista_Boletos(0), Gerador.Boleto)
    End Sub

    <Fact>
    Public Sub Fator_de_vencimento_recomeca_em_1000_depois_de_9999()
        Assert.Equal(9999, Boleto.Fator_Vencimento(New Date(2025, 2, 21)))
        Assert.Equal(1000, Boleto.Fator_Vencimento(New Date(2025, 2, 22)))
    End Sub

End Class
