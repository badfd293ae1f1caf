Imports S9_Ambiente
Imports S9_Classes
Imports S9_Excecao.Excecoes.Permissao
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class OS_Cliente_Tecnico_Relatorios_Testes

    <Fact>
    Public Sub Ordens_Da_Situacao_E_Da_Finalizacao()
        Dim Ordens = {New Linha_OS With {.Numero = "1", .Tecnico = "ANA"},
                      New Linha_OS With {.Numero = "2", .Tecnico = ""},
                      New Linha_OS With {.Numero = "3", .Tecnico = "ANA", .Fechada = True},
                      New Linha_OS With {.Numero = "4", .Tecnico = "BETO", .Fechada = True, .Entregue_Data = #3/10/2026 5:30:00 PM#}}
        Dim Numeros = Function(Situacao As String, De As Date?, Ate As Date?) Linha_OS.Filtrar(Ordens, Situacao, Nothing, De, Ate).Select(Function(L) L.Numero)
        Assert.Equal({"1", "2"}, Numeros("E", Nothing, Nothing))
        Assert.Equal({"1"}, Numeros("T", Nothing, Nothing))
        Assert.Equal({"3", "4"}, Numeros("F", Nothing, Nothing))
        Assert.Equal({"4"}, Numeros("A", #3/1/2026#, #3/10/2026#))
    End Sub

    <Fact>
    Public Sub Tecnico_Pede_Corporate()
        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Try
            Dim Relatorio As New Classe_OS_Tecnico_Relatorio With {.Data_Inicial_Conclusao = #3/1/2026#}
            Ambiente.Seguranca.Habilita_Corporate = False
            Assert.Throws(Of Relatorio_Exclusivo_Corporate)(Sub() Relatorio.Pesquisar_OS_Tecnico())
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

End Class
