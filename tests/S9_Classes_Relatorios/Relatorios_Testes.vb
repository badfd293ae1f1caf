Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Relatorios_Testes

    Private Shared Function Conta(Nivel1 As String, Nivel2 As String, Codigo As String) As Plano_Contas3
        Return New Plano_Contas3 With {.Codigo_Plano_Contas1 = Nivel1, .Nome_Plano_Contas1 = "N" & Nivel1,
                                       .Codigo_Plano_Contas2 = Nivel2, .Nome_Plano_Contas2 = "N" & Nivel2, .Codigo = Codigo}
    End Function

    <Fact>
    Public Sub Plano_De_Contas_Agrupa_Pelos_Dois_Primeiros_Niveis_Na_Ordem_Em_Que_Aparecem()
        Dim Grupos = New Classe_Plano_Contas_Relatorio().Modelo().Agrupar(
            {Conta("1", "01", "001"), Conta("1", "01", "002"), Conta("1", "02", "001"), Conta("2", "01", "001")})

        Assert.Equal({"1 - N1 - 01 - N01", "1 - N1 - 02 - N02", "2 - N2 - 01 - N01"}, Grupos.Select(Function(G) CStr(G.Chave)))
        Assert.Equal({2, 1, 1}, Grupos.Select(Function(G) G.Linhas.Count))
    End Sub

    Private Class Linha_Valor
        Public Property Grupo As String
        Public Property Valor As Decimal?
    End Class

    <Fact>
    Public Sub Colunas_Somadas_Tem_Subtotal_Por_Grupo_E_Total_Geral_Sem_Contar_Valores_Vazios()
        Dim Modelo As New Modelo_Relatorio("Teste") With {.Campo_Grupo = "Grupo"}
        Modelo.Coluna("Grupo", "Grupo").Coluna("Valor", "Valor", "N2", True)
        Dim Linhas = {New Linha_Valor With {.Grupo = "A", .Valor = 10.5D}, New Linha_Valor With {.Grupo = "B", .Valor = 2D},
                      New Linha_Valor With {.Grupo = "A", .Valor = Nothing}, New Linha_Valor With {.Grupo = "A", .Valor = 1.25D}}

        Dim Grupos = Modelo.Agrupar(Linhas)

        Assert.Equal(11.75D, Grupos(0).Totais("Valor"))
        Assert.Equal(2D, Grupos(1).Totais("Valor"))
        Assert.Equal(13.75D, Modelo.Totais(Linhas)("Valor"))
        Assert.Equal("13,75", Modelo_Relatorio.Formatar(Modelo.Totais(Linhas)("Valor"), "N2"))
    End Sub

End Class
