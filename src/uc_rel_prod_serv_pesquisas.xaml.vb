' Code-behind for a control with three search text boxes. Clicking the magnifier on any box sends
' that box to the matching search detail (Detalhe_Pesquisa_1 to 3) of the parent screen's
' controller, along with the root screen, the screen itself and a caption. The parent screen is
' found once through the visual tree and then cached.
Imports System.Windows
Imports S9_Ambiente.Ambiente
Imports S9_Utilitarios_Dados.Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Recursos

Public Class UC_Rel_Prod_Serv_Pesquisas

    Private _Tela_Pai As Tela_Rel_Prod_Serv
    Public Property Tela_Pai As Tela_Rel_Prod_Serv
        Get

            ' The upward visual-tree search runs only while nothing is cached, so a parent given
            ' through the setter is used without a search.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Prod_Serv)(Me, Nothing)
            End If

            Return _Tela_Pai

        End Get
        Set(value As Tela_Rel_Prod_Serv)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub JaltaRioTextBox1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles JaltaRioTextBox1.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa_1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Pesquisa 1 - Busca", JaltaRioTextBox1)

    End Sub

    Private Sub JaltaRioTextBox2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles JaltaRioTextBox2.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa_2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Pesquisa 2 - Busca", JaltaRioTextBox2)

    End Sub

    Private Sub JaltaRioTextBox3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles JaltaRioTextBox3.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa_3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Pesquisa 3 - Busca", JaltaRioTextBox3)

    End Sub

End Class
