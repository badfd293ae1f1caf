Imports S9_Classes
Imports Xunit

Public Class Cheques_Relatorio_Testes

    <Fact>
    Public Sub Cheque_Sai_Sob_O_Grupo_Escolhido_E_Sem_Vendedor_Ou_Caixa_Num_Grupo_Proprio()
        Dim Emissao As Date? = New Date(2026, 4, 7)
        Assert.Equal("ANA", Classe_Cheques_Relatorio.Grupo_Do_Cheque(Classe_Cheques_Relatorio.Agrupamentos.Cliente, "ANA", "BETO", "01", Emissao))
        Assert.Equal("Sem vendedor", Classe_Cheques_Relatorio.Grupo_Do_Cheque(Classe_Cheques_Relatorio.Agrupamentos.Vendedor, "ANA", "", "01", Emissao))
        Assert.Equal("Sem caixa", Classe_Cheques_Relatorio.Grupo_Do_Cheque(Classe_Cheques_Relatorio.Agrupamentos.Caixa, "ANA", "BETO", Nothing, Emissao))
        Assert.Equal("07/04/2026", Classe_Cheques_Relatorio.Grupo_Do_Cheque(Classe_Cheques_Relatorio.Agrupamentos.Data_Emissao, "ANA", "BETO", "01", Emissao))
    End Sub

End Class
