Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cli_For_Contato_Relatorio_Testes

    <Fact>
    Public Sub Periodo_Com_Data_Final_Antes_Da_Inicial_E_Recusado()
        Dim Contatos As New Classe_Cli_For_Contato_Relatorio With {.Data_Inicio_Contato = #3/10/2026#, .Data_Final_Contato = #3/9/2026#}

        Assert.Equal("Data Inicial", Assert.Throws(Of Campo_Incorreto)(Sub() Contatos.Pesquisar_Contatos()).Nome_Campo)
    End Sub

End Class
