Imports S9_Classes
Imports Xunit

Public Class ProdServ_Codigo_Testes

    <Fact>
    Public Sub Ordenacao_do_codigo_poe_numeros_em_ordem_numerica_e_mantem_os_outros()
        Assert.True(String.CompareOrdinal(Classe_ProdServ.Gera_Ordenacao("2"), Classe_ProdServ.Gera_Ordenacao("10")) < 0)
        Assert.Equal("AB-10", Classe_ProdServ.Gera_Ordenacao(" AB-10 "))
    End Sub

End Class
