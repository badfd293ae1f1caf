Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports Xunit

Public Class Movimentos_CFOP_Relatorio_Testes

    Private Shared Function Item(Sequencia As Integer, Data As Date, CFOP As String, Valor As Decimal, Optional Situacao_Nota As String = "Fechada",
                                 Optional Data_Nota As Date? = Nothing, Optional CFOP_Nota As String = Nothing) As Linha_Movimentos_CFOP
        Return New Linha_Movimentos_CFOP With {.Ordem_Movimento = Sequencia, .Sequencia = Sequencia, .Data_Movimento = Data, .Data_Nota = If(Data_Nota, Data),
            .CFOP = CFOP, .CFOP_Nota = CFOP_Nota, .Situacao_Nota = Situacao_Nota, .Quantidade = 1, .Valor = Valor}
    End Function

    Private Shared Function Controlador(Layout As String) As Classe_Movimentos_CFOP_Relatorio
        Return New Classe_Movimentos_CFOP_Relatorio(Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada) With {
            .Data_Inicial = #5/1/2026#, .Data_Final = #5/31/2026#, .Layout = Layout, .Situacao_Baixa = "Nao_Considerar"}
    End Function

    Private Shared Function Texto(Linhas As IEnumerable(Of Linha_Movimentos_CFOP)) As IEnumerable(Of String)
        Return Linhas.Select(Function(L) L.CFOP & " " & L.Sequencia & " " & L.Quantidade.ToString("0") & " " & L.Valor.ToString("0"))
    End Function

    <Fact>
    Public Sub Resumido_Soma_Por_CFOP_Os_Itens_Do_Periodo_Com_Nota_Fechada()
        Dim Relatorio = Controlador("Resumido")
        Dim Itens = {Item(1, #5/3/2026#, "1102", 100D), Item(1, #5/3/2026#, "1102", 50D), Item(2, #5/9/2026#, "1403", 30D), Item(3, #5/12/2026#, "1102", 20D),
                     Item(4, #5/20/2026#, "1403", 9D, "Cancelada"), Item(5, #4/30/2026#, "1102", 5D)}
        Assert.Equal({"1102 0 3 170", "1403 0 1 30"}, Texto(Relatorio.Totalizar(Relatorio.Escolher(Itens))))
    End Sub

    <Fact>
    Public Sub Com_CFOP_Nota_Toma_A_Data_E_O_CFOP_Da_Nota_Um_Movimento_Por_Linha()
        Dim Relatorio = Controlador("Com_CFOP_Nota")
        Relatorio.Considerar_Data_Entrada = "Nota_Entrada"
        Dim Itens = {Item(1, #4/28/2026#, "1102", 100D, Data_Nota:=#5/2/2026#, CFOP_Nota:="5102"), Item(1, #4/28/2026#, "1102", 50D, Data_Nota:=#5/2/2026#),
                     Item(2, #5/9/2026#, "1102", 30D, Data_Nota:=#6/1/2026#, CFOP_Nota:="5102")}
        Assert.Equal({"1102 1 1 50", "5102 1 1 100"}, Texto(Relatorio.Totalizar(Relatorio.Escolher(Itens))))
    End Sub

    ''' <summary>
    ''' The sales and entries keep each item's CFOP by its key (Ordem_CFOP_Prod_NF, else Ordem_CFOP_Serv_NF), as the tax
    ''' class gives it, and never its code: the report reads the keys and names the CFOPs from their register.
    ''' </summary>
    <Fact>
    Public Sub CFOP_Dos_Itens_E_Lido_Pela_Chave_Que_A_Gravacao_Guarda()
        Dim Comandos = Consultas_Traduzidas_Testes.Comandos(
            Sub()
                Dim Relatorio As New Classe_Movimentos_CFOP_Relatorio(Tipo_Relatorio_Movimento_Tipo_Movimento.Saida)
                Relatorio.Detalhe_Filial.Desabilita_Buscas = True
                Relatorio.Detalhe_Filial.Valor_Salvar = 3
                Relatorio.Pesquisar_Movimentos()
            End Sub)
        Dim Itens = Comandos.Single(Function(C) C.Contains("[dbo].[View_Movimento_Prod_Serv]"))
        Assert.Contains("[Ordem_CFOP_Prod_NF]", Itens)
        Assert.Contains("[Ordem_CFOP_Serv_NF]", Itens)
        Assert.DoesNotContain("[Codigo_CFOP_Prod_NF]", Itens)
        Assert.Contains(Comandos, Function(C) C.Contains("FROM [dbo].[CFOP]"))
    End Sub

    ''' <summary>
    ''' An entry imported from an XML note keeps its item's CFOP by its code only (CFOP_NF 1102, no key): the entries by
    ''' CFOP list it under that code and its name, item by item (Amplo) and one line per movement (Normal).
    ''' </summary>
    <Fact>
    Public Sub Item_Com_O_CFOP_So_Pelo_Codigo_E_Listado_Sob_Ele()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Movimento JOIN", {New With {.Ordem = 7, .Sequencia = 7, .Data = #5/10/2026#, .Efetivado_Estoque = True, .Desefetivado_Estoque = False,
                                          .Efetivado_Financeiro = False, .Nome = "F1", .Codigo = "P1", .Nome1 = "Produto 1", .Quantidade = 2D,
                                          .Preco_Total_Com_Desconto = 20D, .Ordem_CFOP_Prod_NF = 0, .Ordem_CFOP_Serv_NF = 0, .CFOP_NF = "1102"}}},
            {"CFOP", {New S9_Classe_Dados.CFOP With {.Ordem = 11, .Codigo = "1102", .Nome = "Compra para comercialização"}}}}
        For Each Layout In {"Amplo", "Normal"}
            Dim Relatorio = Controlador(Layout)
            Relatorio.Situacao_Nfes = "Em_Aberto"
            Consultas_Traduzidas_Testes.Servidor(Sub()
                                                     Relatorio.Detalhe_Filial.Desabilita_Buscas = True
                                                     Relatorio.Detalhe_Filial.Valor_Salvar = 3
                                                     Relatorio.Pesquisar_Movimentos()
                                                 End Sub, Linhas)
            Assert.Equal({"1102 7 2 20"}, Texto(Relatorio.Lista))
            Assert.Equal("Compra para comercialização", Relatorio.Lista.Single().Nome_CFOP)
        Next
    End Sub

End Class
