Imports S9_Classes
Imports Xunit

Public Class Validar_EAN_Testes

    <Fact>
    Public Sub EAN_vale_so_com_o_digito_verificador_certo()
        Assert.True(Classe_Validar_EAN.EAN_Valido("7891000100103"))
        Assert.True(Classe_Validar_EAN.EAN_Valido("96385074"))
        Assert.False(Classe_Validar_EAN.EAN_Valido("7891000100104"))
        Assert.False(Classe_Validar_EAN.EAN_Valido("78910001001"))
        Assert.False(Classe_Validar_EAN.EAN_Valido("789100010010A"))
    End Sub

End Class
