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

    ''' <summary>
    ''' Technician 5 chosen on the report by technician: the orders are those whose services (View_Movimento_Prod_Serv)
    ''' carry him, and their item is the product the order keeps (Prod_Serv: the query's C1), or the name typed for one
    ''' not registered; the technician's name is the query's C2.
    ''' </summary>
    <Fact>
    Public Sub Tecnico_Dos_Servicos_E_Item_Do_Produto()
        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Dim Ordem = Function(Numero As String, Produto As String, Nome_Digitado As String) New With {
                        .Ordem_Cli_For = 1, .Numero = Numero, .Data = CType(#3/2/2026#, Date?), .Codigo = "1001", .Nome = "Ana", .Nome_Prod_Serv = Nome_Digitado,
                        .Tipo_Geral = "", .Fechada = False, .Entregue_Data = CType(Nothing, Date?), .Preco_Total_Com_Desconto_Somado = 0D, .C1 = Produto, .C2 = "Ze"}
        Try
            Ambiente.Seguranca.Habilita_Corporate = True
            Dim Relatorio As New Classe_OS_Tecnico_Relatorio With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#}
            Dim Comandos = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Relatorio.Detalhe_Tecnico.Valor_Chave = "5"
                    Relatorio.Pesquisar_OS_Tecnico()
                End Sub, New Dictionary(Of String, IEnumerable) From {
                    {"Funcionarios", {New S9_Classe_Dados.Funcionarios With {.Ordem = 5, .Codigo = "5", .Nome = "Ze"}}},
                    {"Movimento_Ordem_Servico JOIN", {Ordem("1", "Geladeira Brastemp", ""), Ordem("2", Nothing, "TV Samsung")}}}).Comandos
            Dim Consulta = Assert.Single(Comandos, Function(C) C.Contains("[Movimento_Ordem_Servico]"))
            Assert.Contains("[View_Movimento_Prod_Serv]", Consulta)
            Assert.DoesNotContain("[View_Movimento_Pesquisa]", Consulta)
            Assert.Equal({"1 Geladeira Brastemp Ze", "2 TV Samsung Ze"}, Relatorio.Lista.Select(Function(L) L.Numero & " " & L.Item & " " & L.Tecnico))
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

End Class
