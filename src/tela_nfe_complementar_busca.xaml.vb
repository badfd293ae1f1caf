' Lets the user pick a complementary note for the parent Tela_NFe_Complementar or start a new one.
' Pesquisar fills the results through the parent's controller. Double-click, F2 or B_Selecionar
' choose the selected row, F5 or B_Novo create a note, and B_Voltar only returns. Each exit hides
' this screen through Modulo_Animacoes with a callback that acts on the parent.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classes

Public Class Tela_NFe_Complementar_Busca

    Private _Tela_Pai As Tela_NFe_Complementar

    Public Sub New(ByVal Tela_Pai As Tela_NFe_Complementar)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

        Me._Tela_Pai = Tela_Pai

    End Sub

    Public Async Sub Pesquisar()

        ' Searches by the Ordem of the origin movement's line held by the parent, so the results
        ' depend on that origin already being loaded there.
        Await _Tela_Pai.Controlador.Pesquisar(_Tela_Pai.Controlador_Movimento_Origem.Linha.Ordem)

    End Sub

    Private Sub DataGrid_Busca_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles DataGrid_Busca.MouseDoubleClick

        ' Double-clicks that the helper does not report as a cell click are ignored, so only a
        ' clicked row leads to a selection.
        If Not Funcoes.Verifica_Se_Clicou_Celula_Grid(e) Then Exit Sub

        B_Selecionar_Click()

    End Sub

    Private Sub Tela_NFe_Complementar_Busca_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Handled stays False for every key, F2 and F5 included, so the event keeps routing after
        ' this handler.
        e.Handled = False

        Select Case e.Key
            Case Key.F5
                If B_Novo.IsEnabled Then
                    B_Novo.Focus()
                    Me.B_Novo_Click()
                End If

            Case Key.F2
                If B_Selecionar.IsEnabled Then
                    B_Selecionar.Focus()
                    Me.B_Selecionar_Click()
                End If

            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_NFe_Complementar_Busca_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Gives focus to the next focusable element so the keyboard shortcuts have a target as
        ' soon as the screen opens.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                             _Tela_Pai.Nova_Nota_Complementar()
                                                             _Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                         End Sub, False, Nothing)

    End Sub

    Private Sub B_Selecionar_Click() Handles B_Selecionar.Click

        If DataGrid_Busca.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma nota complementar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Selecionar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Captured before hiding so the callback uses this row even if the grid selection changes
        ' afterwards.
        Dim Mov_Selecionado As Classe_Movimento_NFe_Complementar.Movimento_Nota_Complementar = DataGrid_Busca.SelectedItem

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                             _Tela_Pai.Selecionar_Nota_Complementar(Mov_Selecionado.Ordem)
                                                         End Sub, False, Nothing)

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                             _Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                         End Sub, False, Nothing)

    End Sub

End Class
