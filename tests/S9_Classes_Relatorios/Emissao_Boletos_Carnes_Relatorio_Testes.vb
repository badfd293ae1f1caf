Imports S9_Classes
Imports Xunit

Public Class Emissao_Boletos_Carnes_Relatorio_Testes

    <Fact>
    Public Sub Tela_Escolhe_Boleto_Ou_Carne_E_O_Ultimo_Carne()
        Assert.True(New Classe_Emissao_Boletos_Carnes_Relatorio(Tipo_Tela_Emissao_Boleto_Carne.Tela_Boletos_Contas).Emissao_Boleto)
        Dim Controlador As New Classe_Emissao_Boletos_Carnes_Relatorio(Tipo_Tela_Emissao_Boleto_Carne.Tela_Carne_Parcelas_Receber)
        Assert.False(Controlador.Emissao_Boleto)
        Assert.Null(Controlador.Codigo_Carne_Ate)
        Controlador.Lista_Carnes.Add(New Linha_Carne_Codigo_Barras With {.Documento = "15"})
        Controlador.Lista_Carnes.Add(New Linha_Carne_Codigo_Barras With {.Documento = "22"})
        Assert.Equal("22", Controlador.Codigo_Carne_Ate)
    End Sub

End Class
