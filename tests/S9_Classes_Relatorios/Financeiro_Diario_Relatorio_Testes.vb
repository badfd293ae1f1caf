Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Financeiro_Diario_Relatorio_Testes

    Private Shared ReadOnly Compra As String = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Compra))

    <Fact>
    Public Sub Cada_Dia_Soma_Os_Tipos_Marcados_Com_A_Diferenca_E_O_Saldo()
        Dim Relatorio As New Classe_Financeiro_Diario_Relatorio With {.Data_Inicial = #3/2/2026#, .Data_Final = #3/4/2026#,
                                                                      .Vendas = True, .Compras = True, .TRS = True, .Devolucao = True, .Saldo = True}
        Dim Movimentos = {(#3/1/2026 10:00#, "S", "VND", 100D), (#3/1/2026#, "E", Compra, 30D),
                          (#3/2/2026 9:00#, "S", "VND", 50D), (#3/2/2026 17:00#, "S", "VND", 25D), (#3/2/2026#, "E", "DEV", 10D), (#3/2/2026#, "S", "TRS", 5D),
                          (#3/4/2026#, "E", Compra, 40D), (#3/4/2026#, "S", "DEV", 8D), (#3/4/2026#, "S", "AJS", 99D), (#3/5/2026#, "S", "VND", 1000D)}

        Dim Dias = Relatorio.Totalizar(Movimentos)

        Assert.Equal(70D, Relatorio.Saldo_Anterior)
        Assert.Equal({#3/2/2026#, #3/4/2026#}, Dias.Select(Function(D) D.Data))
        Assert.Equal({75D, 0D}, Dias.Select(Function(D) D.Vendas))
        Assert.Equal({0D, 40D}, Dias.Select(Function(D) D.Compras))
        Assert.Equal({5D, 0D}, Dias.Select(Function(D) D.TRS))
        Assert.Equal({10D, 0D}, Dias.Select(Function(D) D.Devolucao))
        Assert.Equal({0D, 0D}, Dias.Select(Function(D) D.Devolucao_Saida))
        Assert.Equal({70D, -40D}, Dias.Select(Function(D) D.Diferenca))
        Assert.Equal({140D, 100D}, Dias.Select(Function(D) D.Saldo))
    End Sub

    <Fact>
    Public Sub Pede_A_Filial_E_De_Um_Ate_O_Limite_De_Colunas()
        Dim Relatorio As New Classe_Financeiro_Diario_Relatorio With {.Vendas = True}
        Assert.Equal("Filial Acesso", Assert.Throws(Of Campo_Incorreto)(Sub() Relatorio.Validar()).Nome_Campo)
        Relatorio.Detalhe_Filial.Valor_Salvar = 1
        Relatorio.Validar()

        Relatorio.Vendas = False
        Relatorio.Saldo = True
        Assert.Equal("Limite", Assert.Throws(Of Campo_Incorreto)(Sub() Relatorio.Validar()).Nome_Campo)

        Relatorio.Vendas = True : Relatorio.Compras = True : Relatorio.TRS = True : Relatorio.TRE = True
        Relatorio.AJS = True : Relatorio.AJE = True : Relatorio.GRS = True
        Assert.Equal(Relatorio.Limite, Relatorio.Contador)
        Relatorio.Validar()
        Relatorio.GRE = True
        Assert.Equal("Limite", Assert.Throws(Of Campo_Incorreto)(Sub() Relatorio.Validar()).Nome_Campo)
    End Sub

End Class
