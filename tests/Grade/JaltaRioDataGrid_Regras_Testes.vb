Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports JaltaRioControls
Imports Xunit

Public Class JaltaRioDataGrid_Regras_Testes

    Private Class Cidade
        Public Property Nome As String
        Public Property UF As String
    End Class

    Private Class Cliente
        Public Property Nome As String
        Public Property Cidade As Cidade
        Public Property Valor As Object
        Public Property Telefones As New List(Of String)
        Public Property Acesso As New Dictionary(Of String, Boolean)
    End Class

    <Fact>
    Public Sub Ler_Valor_Segue_O_Caminho_Da_Linha()
        Dim Item As New Cliente With {.Nome = "Ana", .Cidade = New Cidade With {.Nome = "Niterói"}}
        Item.Telefones.Add("2222-0000")
        Item.Acesso("Exibir_Filiais") = True

        Assert.Equal("Niterói", JaltaRioDataGrid_Regras.Ler_Valor(Item, "Cidade.Nome"))
        Assert.Equal("2222-0000", JaltaRioDataGrid_Regras.Ler_Valor(Item, "Telefones[0]"))
        Assert.Equal(True, JaltaRioDataGrid_Regras.Ler_Valor(Item, "Acesso[Exibir_Filiais]"))
        Assert.Null(JaltaRioDataGrid_Regras.Ler_Valor(New Cliente, "Cidade.Nome"))
        Assert.Null(JaltaRioDataGrid_Regras.Ler_Valor(Item, "Inexistente"))
    End Sub

    <Fact>
    Public Sub Somar_Soma_So_Os_Numeros_Da_Coluna()
        Dim Itens = {New Cliente With {.Valor = 10.5D}, New Cliente With {.Valor = 2}, New Cliente With {.Valor = "3"}, New Cliente, New Cliente With {.Valor = 1.25R}}

        Assert.Equal(13.75D, JaltaRioDataGrid_Regras.Somar(Itens, "Valor"))
    End Sub

    <Fact>
    Public Sub Passa_Filtro_Exige_Todos_Os_Filtros_Sem_Distinguir_Acentos_E_Caixa()
        Dim Item As New Cliente With {.Nome = "José Antônio", .Cidade = New Cidade With {.UF = "RJ"}}

        Assert.True(JaltaRioDataGrid_Regras.Passa_Filtro(Item, Filtro({"Nome", "jose an"})))
        Assert.True(JaltaRioDataGrid_Regras.Passa_Filtro(Item, Filtro({"Nome", "ANTONIO", "Cidade.UF", "rj", "Valor", " "})))
        Assert.False(JaltaRioDataGrid_Regras.Passa_Filtro(Item, Filtro({"Nome", "antonio", "Cidade.UF", "SP"})))
    End Sub

    Private Shared Function Filtro(Pares As String()) As IEnumerable(Of KeyValuePair(Of String, String))
        Return Enumerable.Range(0, Pares.Length \ 2).Select(Function(I) New KeyValuePair(Of String, String)(Pares(2 * I), Pares(2 * I + 1)))
    End Function

    <Fact>
    Public Sub Texto_Celula_Mostra_Como_A_Grade()
        Assert.Equal("Sim", JaltaRioDataGrid_Regras.Texto_Celula(True))
        Assert.Equal("05/03/2024", JaltaRioDataGrid_Regras.Texto_Celula(New Date(2024, 3, 5)))
        Assert.Equal("05/03/2024 14:30:00", JaltaRioDataGrid_Regras.Texto_Celula(New Date(2024, 3, 5, 14, 30, 0)))
        Assert.Equal("1.234,50", JaltaRioDataGrid_Regras.Texto_Celula(1234.5D, "N2"))
        Assert.Equal("12,50 %", JaltaRioDataGrid_Regras.Texto_Celula(12.5D, "{0:N2} %"))
        Assert.Equal("", JaltaRioDataGrid_Regras.Texto_Celula(Nothing, "N2"))
    End Sub

    <Fact>
    Public Sub Escrever_Planilha_Grava_Cabecalho_E_Linhas_Em_Folhas_De_Nomes_Distintos()
        Dim Arquivo = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Try
            Dim Itens As New List(Of Cliente) From {New Cliente With {.Nome = "Ana", .Valor = 10.5D}, Nothing, New Cliente With {.Nome = "Rui", .Valor = New Date(2024, 1, 2)}}
            Using Documento = SpreadsheetDocument.Create(Arquivo, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
                Dim Linhas = JaltaRioDataGrid_Regras.Linhas_Exportacao(Itens, {"Nome", "Valor"})
                JaltaRioDataGrid_Regras.Escrever_Planilha(Documento, "Contas a Pagar", {"Nome", "Valor"}, Linhas)
                JaltaRioDataGrid_Regras.Escrever_Planilha(Documento, "Contas a Pagar", {"Nome"}, {New Object() {"Só"}})
                Documento.WorkbookPart.Workbook.Save()
            End Using

            Using Documento = SpreadsheetDocument.Open(Arquivo, False)
                Dim Folhas = Documento.WorkbookPart.Workbook.Sheets.Elements(Of Sheet)().ToList()
                Assert.Equal({"Contas a Pagar", "Contas a Pagar (2)"}, Folhas.Select(Function(F) F.Name.Value))

                Dim Parte = DirectCast(Documento.WorkbookPart.GetPartById(Folhas(0).Id), WorksheetPart)
                Dim Linhas = Parte.Worksheet.Descendants(Of Row)().ToList()
                Assert.Equal(3, Linhas.Count)
                Dim Celulas = Linhas.Select(Function(L) L.Elements(Of Cell)().Select(Function(C) If(C.CellValue IsNot Nothing, C.CellValue.Text, C.InnerText)).ToArray()).ToList()
                Assert.Equal({"Nome", "Valor"}, Celulas(0))
                Assert.Equal({"Ana", "10.5"}, Celulas(1))
                Assert.Equal({"Rui", "02/01/2024"}, Celulas(2))
                Assert.Equal(CellValues.Number, Linhas(1).Elements(Of Cell)().Last().DataType.Value)
                Assert.Equal("B3", Linhas(2).Elements(Of Cell)().Last().CellReference.Value)
            End Using
        Finally
            File.Delete(Arquivo)
        End Try
    End Sub

    <Fact>
    Public Sub Nome_Planilha_Tira_Caracteres_Proibidos_E_Cabe_Em_31_Letras()
        Assert.Equal("Vendas 2024-01", JaltaRioDataGrid_Regras.Nome_Planilha("Vendas [2024/01]".Replace("/", "-"), {}))
        Assert.Equal("Planilha", JaltaRioDataGrid_Regras.Nome_Planilha("?*:", {}))
        Dim Longo = New String("x"c, 40)
        Assert.Equal(New String("x"c, 27) & " (2)", JaltaRioDataGrid_Regras.Nome_Planilha(Longo, {New String("x"c, 31)}))
    End Sub

    <Fact>
    Public Sub Nome_Coluna_Planilha_Conta_Em_Letras()
        Assert.Equal({"A", "Z", "AA", "AZ", "ZZ", "AAA"}, {0, 25, 26, 51, 701, 702}.Select(Function(I) JaltaRioDataGrid_Regras.Nome_Coluna_Planilha(I)))
    End Sub

    <Fact>
    Public Sub Especificacao_Colunas_Le_Cabecalho_Campo_E_Largura()
        Dim Colunas = JaltaRioDataGrid_Regras.Especificacao_Colunas("Lote:S:200,Data_Fabricação:Data_Fabricao:100, Serie")

        Assert.Equal({"Lote", "Lote", "200"}, Colunas(0))
        Assert.Equal({"Data Fabricação", "Data_Fabricao", "100"}, Colunas(1))
        Assert.Equal({"Serie", "Serie", ""}, Colunas(2))
    End Sub

    <Fact>
    Public Sub Aplicar_Mascara_Completa_Com_Zeros_E_Respeita_O_Que_Nao_Cabe()
        Assert.Equal("01.23.456", JaltaRioDataGrid_Regras.Aplicar_Mascara("123456", "00.00.000"))
        Assert.Equal("07", JaltaRioDataGrid_Regras.Aplicar_Mascara("7", "00"))
        Assert.Equal("05/03/2024", JaltaRioDataGrid_Regras.Aplicar_Mascara("5032024", "00/00/0000"))
        Assert.Equal("123", JaltaRioDataGrid_Regras.Aplicar_Mascara("123", "00"))
        Assert.Equal("abc", JaltaRioDataGrid_Regras.Aplicar_Mascara("abc", "00"))
    End Sub

End Class
