Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Contatos_Efetuados_Testes

    <Fact>
    Public Sub Contato_Lido_Nao_Guarda_O_Tipo_Nem_O_Funcionario_Do_Contato_Anterior()
        Dim Efetuados As New Classe_Cli_For_Efetuados
        With Efetuados.Detalhe_Tipo_Contato
            .Desabilita_Buscas = True
            .Valor_Salvar = 7
            .Valor_Chave = "3"
            .Valor_Detalhe = "Visita"
            .Desabilita_Buscas = False
        End With

        Efetuados.Detalhe_Funcionario.Desabilita_Buscas = True
        Efetuados.Detalhe_Funcionario.Valor_Salvar = 4
        Efetuados.Detalhe_Funcionario.Desabilita_Buscas = False

        Efetuados.Linha = New View_Contatos_Efetuados_Tipo With {.Ordem = 12, .Ordem_Tipo_Contato = 0, .Ordem_Funcionario = 0}

        Assert.Equal(0, Efetuados.Detalhe_Tipo_Contato.Valor_Salvar)
        Assert.Null(Efetuados.Detalhe_Tipo_Contato.Valor_Chave)
        Assert.Equal("", Efetuados.Detalhe_Tipo_Contato.Valor_Detalhe)
        Assert.Equal(0, Efetuados.Detalhe_Funcionario.Valor_Salvar)
    End Sub

End Class
