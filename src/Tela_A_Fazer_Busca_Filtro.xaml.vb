' Code-behind for the filter panel of a to-do search screen. Every button and field handler
' reaches the filter controller through the parent search screen held in Tela_Pai, which is looked
' up from this control on first read and then cached. Saving reports any exception in a modal
' dialog instead of letting it propagate. The area field opens a modal area picker from its
' magnifier, pushes its text to its binding source whenever the menu's submenu closes, and Tab
' inside that menu jumps straight to the parent's Buscar element.
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Xaml

Partial Public Class Tela_A_Fazer_Busca_Filtro

    ''' <summary>
    ''' Cached parent search screen; stays Nothing until the first read of Tela_Pai or an explicit
    ''' assignment through the setter.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, A_Fazer, A_Fazer_Pesquisa_Detalhe, Classe_A_Fazer, ControleEdicaoLocal)

    Public Property Tela_Pai() As Tela_Busca_Simples(Of S9DbContext, A_Fazer, A_Fazer_Pesquisa_Detalhe, Classe_A_Fazer, ControleEdicaoLocal)
        Get
            ' The lookup starts from Me and runs only while the field is Nothing, so once a parent
            ' is found or assigned every later read reuses it; while the field stays Nothing, each
            ' read repeats the lookup.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, A_Fazer, A_Fazer_Pesquisa_Detalhe, Classe_A_Fazer, ControleEdicaoLocal))(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, A_Fazer, A_Fazer_Pesquisa_Detalhe, Classe_A_Fazer, ControleEdicaoLocal))
            ' Assigning here bypasses the lookup entirely, so the given screen is used even if it
            ' is not an ancestor of this panel.
            _Tela_Pai = value
        End Set
    End Property

#Region "Botões"

    ''' <summary>
    ''' Saves the current filter list through the parent's filter controller.
    ''' </summary>
    Private Sub B_Gravar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Gravar.Click

        Try

            Tela_Pai.Controlador.Controlador_Filtro.Gravar_Lista()

        Catch ex As Exception
            ' The exception is caught and its message is appended below a fixed explanation, so a
            ' failed save leaves the panel open with the error shown over the parent screen.
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                       Tela_Pai.Tela_Em_Si,
                                       "Erro",
                                       "Houve o erro abaixo ao tentar gravar os filtros da tela de busca." & vbNewLine & vbNewLine & ex.Message,
                                        Nothing,
                                        Nothing,
                                        False, "",
                                            CInt(S9_Funcoes.Tamanhos_Dialogo_Modal.Dialogo_Media),
                                        Nothing,
                                        B_Gravar, Nothing, "",
                                        TextAlignment.Center, False, True, False)
        End Try

    End Sub

    ''' <summary>
    ''' Resets the filter controller's properties; unlike saving, this has no Try, so any exception
    ''' goes back to the WPF event routing.
    ''' </summary>
    Private Sub B_Limpar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Limpar.Click
        Tela_Pai.Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Opens the area selection dialog titled "Áreas - Busca", seeded with whatever is currently
    ''' typed in Area_Busca, with margins of 200 horizontally and 70 vertically, and the parent's
    ''' Buscar element passed in two argument positions.
    ''' </summary>
    Private Sub Area_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Area_Busca.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Areas.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                                Tela_Pai.Tela_Em_Si,
                                                                                                "Áreas - Busca",
                                                                                                 Tela_Pai.Buscar,
                                                                                                 Nothing,
                                                                                                 Area_Busca.Text,
                                                                                                 Nothing,
                                                                                                 Nothing,
                                                                                                 Nothing,
                                                                                                 "",
                                                                                                 Nothing,
                                                                                                 Nothing,
                                                                                                 New Thickness(200, 70, 200, 70),
                                                                                                 Tela_Pai.Buscar,
                                                                                                 False,
                                                                                                 False,
                                                                                                 S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Modal,
                                                                                                 Nothing,
                                                                                                 0,
                                                                                                 True,
                                                                                                 True,
                                                                                                 True,
                                                                                                 "")
    End Sub


#End Region

#Region "Navegar menus"

    Private Sub M_Area_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles M_Area.KeyDown
        ' Marking the key as handled stops WPF's default Tab navigation inside the menu, so focus
        ' moves to the parent's Buscar element instead of the next control in tab order.
        If e.Key = Key.Tab Then
            e.Handled = True
            Tela_Pai.Buscar.Focus()
        End If
    End Sub

    Private Sub M_Area_SubmenuClosed(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles M_Area.SubmenuClosed
        ' Forces Area_Busca's current text into its bound source when the submenu closes, rather
        ' than waiting for the binding's own update trigger.
        Area_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub


#End Region

End Class
