Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Modulo_Relatorios_Testes

    <Fact>
    Public Sub Layout_Configuravel_Poe_Textos_E_Campos_Nas_Colunas_E_Repete_A_Linha_Dos_Itens()
        Dim Campos = {New Layout_Impressao_Campos With {.Linha = "1", .Coluna = "0", .Tipo_Campo = "0", .Campo_Nome = "Pedido"},
                      New Layout_Impressao_Campos With {.Linha = "1", .Coluna = "10", .Tipo_Campo = "1", .Campo_Banco = "Sequencia"},
                      New Layout_Impressao_Campos With {.Linha = "2", .Coluna = "0", .Tipo_Campo = "4", .Campo_Banco = "Nome"},
                      New Layout_Impressao_Campos With {.Linha = "2", .Coluna = "8", .Tipo_Campo = "1", .Campo_Banco = "Quantidade"},
                      New Layout_Impressao_Campos With {.Linha = "3", .Coluna = "0", .Tipo_Campo = "2", .Campo_Banco = "Logo"}}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Nome = "PREGO", .Quantidade = 2D}, New View_Movimento_Prod_Serv With {.Nome = "ARAME", .Quantidade = 1.5D}}

        Dim Linhas = Modulo_Relatorios.Montar_Texto(Campos, {New Movimento With {.Sequencia = 42}}, Itens)

        Assert.Equal({"Pedido    42", "PREGO   " & 2D.ToString("N2"), "ARAME   " & 1.5D.ToString("N2")}, Linhas)
    End Sub

    <Fact>
    Public Sub Ticket_Em_Pdf_Escreve_As_Linhas_Com_Acentos_Em_Courier()
        Dim Pdf = Modulo_Relatorios.Pdf_Texto({"Saída nº 7 (à vista)", "  2 x PREGO"})
        Dim Texto = Text.Encoding.GetEncoding(1252).GetString(Pdf)

        Assert.StartsWith("%PDF-1.4", Texto)
        Assert.Contains("/BaseFont /Courier /Encoding /WinAnsiEncoding", Texto)
        Assert.Contains("(Saída nº 7 \(à vista\)) Tj T*" & vbLf & "(  2 x PREGO) Tj T*", Texto)
        Dim Xref = CInt(Texto.Substring(Texto.LastIndexOf("startxref") + 10).Split({vbLf}, StringSplitOptions.None)(0))
        Assert.Equal("xref", Texto.Substring(Xref, 4))
    End Sub

End Class
