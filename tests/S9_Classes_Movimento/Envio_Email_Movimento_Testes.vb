Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Envio_Email_Movimento_Testes

    <Fact>
    Public Sub Enderecos_Digitados_E_Dos_Contatos_Vao_Uma_Vez_Cada()
        Dim Envio As New Classe_Movimento_Envio_Email(Nothing, False) With {.Emails = "ana@loja.com; beto@loja.com" & vbCrLf & "ANA@loja.com"}

        Envio.Adiciona_Itens({New Cli_For_Contatos With {.Email = " caio@loja.com "}, New Cli_For_Contatos With {.Email = "beto@loja.com"}, New Cli_For_Contatos With {.Email = ""}})

        Assert.Equal({"ana@loja.com", "beto@loja.com", "caio@loja.com"}, Envio.Lista_Emails)
        Assert.Equal("ana@loja.com" & vbCrLf & "beto@loja.com" & vbCrLf & "caio@loja.com", Envio.Emails)
    End Sub

End Class
