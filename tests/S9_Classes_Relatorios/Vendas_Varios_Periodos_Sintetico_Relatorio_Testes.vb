Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Permissao
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Vendas_Varios_Periodos_Sintetico_Relatorio_Testes

    Private Shared Function Venda(Data As Date, Valor As Decimal) As Movimento
        Return New Movimento With {.Data = Data.AddHours(15), .Preco_Final_Somado = Valor}
    End Function

    <Fact>
    Public Sub Cada_Periodo_Soma_As_Vendas_Do_Primeiro_Ao_Ultimo_Dia()
        Dim Relatorio As New Classe_Vendas_Varios_Periodos_Sintetico_Relatorio
        Relatorio.Adicionar_Datas(New Classe_Vendas_Por_Periodo_Relatorio_Datas With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#})
        Relatorio.Adicionar_Datas(New Classe_Vendas_Por_Periodo_Relatorio_Datas With {.Data_Inicial = #1/1/2026#, .Data_Final = #1/31/2026#})
        Relatorio.Adicionar_Datas(New Classe_Vendas_Por_Periodo_Relatorio_Datas With {.Data_Inicial = #3/31/2026#, .Data_Final = #4/2/2026#})
        Dim Vendas = {Venda(#1/1/2026#, 10D), Venda(#1/31/2026#, 20D), Venda(#2/1/2026#, 99D), Venda(#3/1/2026#, 5D), Venda(#3/31/2026#, 7D), Venda(#4/2/2026#, 1D)}

        Dim Linhas = Relatorio.Totalizar(Vendas)

        Assert.Equal({"01/03/2026 a 31/03/2026", "01/01/2026 a 31/01/2026", "31/03/2026 a 02/04/2026"}, Linhas.Select(Function(L) L.Periodo))
        Assert.Equal({2, 2, 2}, Linhas.Select(Function(L) L.Vendas))
        Assert.Equal({12D, 30D, 8D}, Linhas.Select(Function(L) L.Valor))
    End Sub

    <Fact>
    Public Sub So_Nas_Versoes_Corporate()
        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Try
            Dim Relatorio As New Classe_Vendas_Varios_Periodos_Sintetico_Relatorio
            Ambiente.Seguranca.Habilita_Corporate = False
            Assert.Throws(Of Relatorio_Exclusivo_Corporate)(Sub() Relatorio.Pesquisar_Vendas())
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

End Class
