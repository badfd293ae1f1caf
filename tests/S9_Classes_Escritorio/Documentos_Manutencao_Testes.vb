Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Documentos_Manutencao_Testes

    <Fact>
    Public Sub Remover_Sem_Documento_Selecionado_E_Recusado()
        Dim Manutencao As New Classe_Documentos_Manutencao

        Assert.Equal("Documentos", Assert.Throws(Of Campo_Incorreto)(Sub() Manutencao.Apagar_Documentos_Selecionados(New List(Of View_Documentos))).Nome_Campo)
    End Sub

    ''' <summary>The register's maintenance search with "Vencidas" lists only the documents whose date to change has passed.</summary>
    <Fact>
    Public Sub Busca_Das_Vencidas_Le_A_Data_A_Alterar()
        Dim Todas = Consultas_Traduzidas_Testes.Comandos(Sub() Call New Classe_Documentos_Manutencao().Pesquisar())
        Dim Vencidas = Consultas_Traduzidas_Testes.Comandos(Sub()
                                                                Dim Manutencao As New Classe_Documentos_Manutencao With {.Somente_Vencidas = True}
                                                                Manutencao.Pesquisar()
                                                            End Sub)

        Assert.DoesNotContain("[Data_Alterar] <", Assert.Single(Todas))
        Assert.Contains("[Data_Alterar] <", Assert.Single(Vencidas))
    End Sub

End Class
