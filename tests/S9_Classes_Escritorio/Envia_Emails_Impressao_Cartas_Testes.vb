Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Envia_Emails_Impressao_Cartas_Testes

    ''' <summary>
    ''' Each code [Cliente.Campo] takes the addressee's customer field, else the mailing row's (a contact's own name
    ''' when the row has no customer); in a letter's RTF the values are written as RTF.
    ''' </summary>
    <Fact>
    Public Sub Carta_Troca_Os_Codigos_Pelos_Campos_Do_Destinatario()
        Dim Com_Cliente As New Mala_Direta_Detalhe With {
            .Mala_Direta = New View_Mala_Direta_Manutencao With {.Nome = "Sr. Ana", .Email = "ana@loja.com", .Cidade = "Curitiba"},
            .Cliente = New Cli_For With {.Nome = "Loja São João", .Cidade = "Curitiba"}}
        Dim Sem_Cliente As New Mala_Direta_Detalhe With {.Mala_Direta = New View_Mala_Direta_Manutencao With {.Nome = "Bia", .Cidade = "Recife"}}
        Dim Texto = "Prezado [Cliente.Nome], de [Cliente.Cidade] ([Cliente.Email])"

        Assert.Equal("Prezado Loja São João, de Curitiba (ana@loja.com)", Classe_Envia_Emails_Impressao_Cartas.Substituir(Texto, Com_Cliente, False))
        Assert.Equal("Prezado Bia, de Recife ()", Classe_Envia_Emails_Impressao_Cartas.Substituir(Texto, Sem_Cliente, False))
        Assert.Equal("{\rtf1 Prezado Loja S\u227?o Jo\u227?o}", Classe_Envia_Emails_Impressao_Cartas.Substituir("{\rtf1 Prezado [Cliente.Nome]}", Com_Cliente, True))
    End Sub

End Class
