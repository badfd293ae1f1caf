Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Mensagens_Relatorio_Testes

    <Fact>
    Public Sub Mensagens_Do_Periodo_Pedem_A_Data_Final_Nao_Anterior_A_Inicial()
        Dim Mensagens As New Classe_Mensagens_Relatorio With {.Data_Inicial = #5/2/2026#, .Data_Final = #5/1/2026#}

        Assert.Equal("Data Inicial", Assert.Throws(Of Campo_Incorreto)(Sub() Mensagens.Pesquisa_Mensagens(False, 0)).Nome_Campo)
    End Sub

End Class
