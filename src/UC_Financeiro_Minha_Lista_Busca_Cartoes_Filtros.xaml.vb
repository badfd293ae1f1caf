' A filter panel whose search button makes the enclosing
' Tela_Financeiro_Minha_Lista_Busca_Cartoes, found by walking up the visual tree, run its
' Pesquisar.
Imports System.Windows

Public Class UC_Financeiro_Minha_Lista_Busca_Cartoes_Filtros
    Public ReadOnly Property Tela_Pai As Tela_Financeiro_Minha_Lista_Busca_Cartoes
        Get
            ' The Static local caches the found parent per instance; a Nothing result is searched
            ' again on the next access.
            Static telaPaiEncontrada As Tela_Financeiro_Minha_Lista_Busca_Cartoes
            If telaPaiEncontrada Is Nothing Then
                telaPaiEncontrada = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Financeiro_Minha_Lista_Busca_Cartoes)(Me, Nothing)
            End If
            Return telaPaiEncontrada
        End Get
    End Property

    Private Sub B_Busca_Click(sender As Object, e As RoutedEventArgs) Handles B_Busca.Click
        Tela_Pai.Pesquisar()
    End Sub
End Class
