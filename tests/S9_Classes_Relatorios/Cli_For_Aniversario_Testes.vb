Imports S9_Classes
Imports Xunit

Public Class Cli_For_Aniversario_Testes

    <Fact>
    Public Sub Mes_Escolhido_Pelo_Numero_Ou_Pelo_Nome_E_Fora_Do_Ano_Nenhum()
        Assert.Equal(3, Classe_Cli_For_Aniversario.Numero_Mes("Março"))
        Assert.Equal(3, Classe_Cli_For_Aniversario.Numero_Mes("03"))
        Assert.Equal(12, Classe_Cli_For_Aniversario.Numero_Mes(12))
        Assert.Equal(0, Classe_Cli_For_Aniversario.Numero_Mes("13"))
    End Sub

    <Fact>
    Public Sub Dias_Mes_E_Telefone_Dados_Chegam_A_Cada_Pesquisa_Do_Relatorio()
        ' As the screen's boxes hand them on: the days as whole numbers, the month and the phone as typed; printed twice.
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Aniversarios As New Classe_Cli_For_Aniversario With {.Dia_Inicial = 10, .Dia_Final = 20, .Mes = "03", .Telefone = "(11) 3333"}
                                                                Aniversarios.Executa_Pesquisa(Nothing, 0, False, False, False, False, False)
                                                                Aniversarios.Mes = "Abril"
                                                                Aniversarios.Telefone = Nothing
                                                                Aniversarios.Executa_Pesquisa(Nothing, 0, False, False, False, False, False)
                                                            End Sub)
        Assert.Equal({"3 10 20 113333", "4 10 20 "}, Servidor.Valores.Select(Function(V) String.Join(" ", V("@p__linq__0"), V("@p__linq__1"), V("@p__linq__2"), V("@p__linq__5"))))
    End Sub

End Class
