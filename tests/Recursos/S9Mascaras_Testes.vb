Imports JaltaRioControls
Imports S9_Recursos
Imports Xunit

Public Class S9Mascaras_Testes

    <Fact>
    Public Sub Mascaras_De_Codigo_E_Data_Formatam_O_Que_Se_Digita()
        Assert.Equal("18/12/2026", Regras_Mascara.Aplicar(S9Mascaras.Data, "18122026"))
        Assert.True(Regras_Mascara.Completa(S9Mascaras.Data, "18122026"))
        Assert.Equal("1234", Regras_Mascara.Aplicar(S9Mascaras.Codigo, "12a34"))
        Assert.Equal("12345", Regras_Mascara.Aplicar(S9Mascaras.Codigo, "1234567"))
    End Sub

End Class
