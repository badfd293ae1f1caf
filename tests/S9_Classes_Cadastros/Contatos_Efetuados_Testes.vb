Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Contatos_Efetuados_Testes

    <Fact>
    Public Sub Contato_Lido_Sem_Tipo_Nao_Guarda_O_Tipo_Do_Contato_Anterior()
        Dim Efetuados As New Classe_Cli_For_Efetuados
        With Efetuados.Detalhe_Tipo_Contato
            .Desabilita_Buscas = True
            .Valor_Salvar = 7
            .Valor_Chave = "3"
            .Valor_Detalhe = "Visita"
            .Desabilita_Buscas = False
        End With

        Efetuados.Linha = New View_Contatos_Efetuados_Tipo With {.Ordem = 12, .Ordem_Tipo_Contato = 0}

        Assert.Equal(0, Efetuados.Detalhe_Tipo_Contato.Valor_Salvar)
        Assert.Null(Efetuados.Detalhe_Tipo_Contato.Valor_Chave)
        Assert.Equal("", Efetuados.Detalhe_Tipo_Contato.Valor_Detalhe)
    End Sub

End Class
