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

End Class
