' Handles the events of a filter panel and forwards each one to an enclosing Tela_Busca_Simples,
' found through Localiza_Visual_Parent starting from this control. Changing a type checkbox calls
' Reseta_7_Segundos on the parent's Buscar control. Tab in the Bandeira or Filial menus, or
' closing their submenus, commits the typed text to its binding. The buttons save or clear the
' filter through the parent's Controlador_Filtro, and the lupa clicks open Selecionar lookups
' seeded with the current text.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Arvore_Visual
Imports S9_Classe_Dados

Public Class Tela_Cartoes_Busca_Filtro

    ''' <summary>
    ''' Caches the parent so the lookup runs once it succeeds; the setter can also assign it
    ''' directly.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Administradoras_Cartao, Administradoras_Cartao, S9_Classes.Classe_Administradora_Cartoes, Tela_Cartoes)

    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Administradoras_Cartao, Administradoras_Cartao, S9_Classes.Classe_Administradora_Cartoes, Tela_Cartoes)
        Get
            ' The lookup is retried on every access while no matching ancestor has been found, and
            ' a Nothing result makes the handlers below throw.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Administradoras_Cartao, Administradoras_Cartao, S9_Classes.Classe_Administradora_Cartoes, Tela_Cartoes))(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Administradoras_Cartao, Administradoras_Cartao, S9_Classes.Classe_Administradora_Cartoes, Tela_Cartoes))
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' All six checkbox transitions share this handler, so checking and unchecking any type react
    ''' the same way.
    ''' </summary>
    Private Sub Tipos_Alterados(sender As Object, e As RoutedEventArgs) Handles Tipo_Debito.Checked, Tipo_Credito.Checked, Tipo_Convenio.Checked, Tipo_Debito.Unchecked, Tipo_Credito.Unchecked, Tipo_Convenio.Unchecked

        Tela_Pai.Buscar.Reseta_7_Segundos()

    End Sub

    Private Sub M_Bandeira_KeyDown(sender As Object, e As KeyEventArgs) Handles M_Bandeira.KeyDown

        If e.Key = Key.Tab Then

            ' Pushes the text to its binding source before focus leaves, so the filter holds the
            ' typed value.
            Bandeira_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

            Tela_Pai.Buscar.Focus()

            ' Marking the key handled stops the default Tab navigation, leaving focus on Buscar
            ' rather than the next tab stop.
            e.Handled = True

        End If

    End Sub

    Private Sub M_Filial_KeyDown(sender As Object, e As KeyEventArgs) Handles M_Filial.KeyDown

        If e.Key = Key.Tab Then

            Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

            Tela_Pai.Buscar.Focus()

            e.Handled = True

        End If

    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        Tela_Pai.Controlador.Controlador_Filtro.Gravar_Lista()

    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click

        Tela_Pai.Controlador.Controlador_Filtro.Limpar_Propriedades()

    End Sub

    Private Sub M_Bandeira_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Bandeira.SubmenuClosed

        ' Commits the text when the submenu closes by any means other than Tab.
        Bandeira_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

    Private Sub M_Filial_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuClosed

        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

    Private Sub Bandeira_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Bandeira_Busca.Clicou_Lupa

        ' Starts the lookup from the current Bandeira_Busca text; Tela_Pai.Buscar fills two
        ' separate argument positions of Selecionar.
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Bandeira.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Bandeiras - Busca", Tela_Pai.Buscar, Nothing, Bandeira_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Tela_Pai.Buscar, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa

        ' Mirrors the Bandeira lookup, but uses Detalhe_Filial with Filial_Busca's text and its
        ' own title.
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Tela_Pai.Buscar, Nothing, Filial_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Tela_Pai.Buscar, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

End Class
