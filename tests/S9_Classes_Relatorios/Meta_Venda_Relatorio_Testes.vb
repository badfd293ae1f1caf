Imports S9_Classes
Imports Xunit

Public Class Meta_Venda_Relatorio_Testes

    <Fact>
    Public Sub O_Que_Falta_Da_Meta_Se_Divide_Pelos_Dias_Que_Restam_Sem_Os_Feriados()
        Dim Dias = Classe_Meta_Venda_Relatorio.Dias_Restantes(#3/20/2026#, #3/31/2026#, 1)
        Assert.Equal(10, Dias)

        Dim Linha = Classe_Meta_Venda_Relatorio.Nova_Linha("1 - Ana", 10000D, 7500D, Dias)
        Assert.Equal({75D, 2500D, 250D}, {Linha.Percentual, Linha.Falta, Linha.Por_Dia})

        Dim Batida = Classe_Meta_Venda_Relatorio.Nova_Linha("2 - Bia", 1000D, 1200D, 0)
        Assert.Equal({120D, 0D, 0D}, {Batida.Percentual, Batida.Falta, Batida.Por_Dia})
    End Sub

End Class
