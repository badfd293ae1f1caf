Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Configuracao_Impressoras_Testes

    <Fact>
    Public Sub Impressora_Da_Copia_Do_Ticket_So_Na_Versao_Corporate()
        Dim Linha As New Configuracao_Impressoras With {.Impressora_Ticket_Orcamento = "Caixa 1", .Impressora_Ticket_Copia = "Balcão"}
        Assert.Equal("Ticket Cópia", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Configuracao_Impressoras.Validar(Linha, False)).Nome_Campo)
        Classe_Configuracao_Impressoras.Validar(Linha, True)
        Linha.Impressora_Ticket_Copia = ""
        Classe_Configuracao_Impressoras.Validar(Linha, False)
    End Sub

End Class
