Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Agenda_Testes

    <Fact>
    Public Sub Contato_Sem_Nome_Nao_E_Gravado()
        Dim Agenda As New Classe_Agenda With {.Linha = New Agenda With {.Nome = " "}}

        Assert.Equal("Nome", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Agenda.Gravar_Linha()).Nome_Campo)
    End Sub

End Class
