' Acts as the filter panel of an agenda search screen, forwarding user actions to the parent
' screen's agenda filter controller. When the control loads, it walks up the visual tree to find
' its enclosing Tela_Busca_Simples and stores it in _Tela_Pai. Every other handler reaches the
' controller, the root screen and the Buscar control through that reference, so they rely on
' Loaded having run first. Area selection, saving and clearing each call
' Controlador_Filtro_Agenda, while the menu key and submenu handlers move focus back to Buscar or
' commit what was typed before the menu is left.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class AgendaFilterSearchScreen

    ''' <summary>
    ''' Reference to the enclosing search screen, assigned only in the Loaded handler; its five type
    ''' arguments are the same ones passed to Localiza_Visual_Parent there, so changing one place
    ''' means changing both.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, _
                                                          S9_Classe_Dados.Agenda, _
                                                          S9_Classe_Dados.Agenda_Detalhes, _
                                                          S9_Classes.Classe_Agenda, _
                                                          Tela_Agenda)

    '-------------------------------------------------------------------------------------------------
    ' Evento de loaded do controle
    '-------------------------------------------------------------------------------------------------
    Private Sub Tela_Agenda_Busca_Filtro_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Copiar o ponteiro para tela
        _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, _
                                                          S9_Classe_Dados.Agenda, _
                                                          S9_Classe_Dados.Agenda_Detalhes, _
                                                          S9_Classes.Classe_Agenda, _
                                                          Tela_Agenda))(Me, Nothing)

    End Sub

    '-------------------------------------------------------------------------------------------------
    ' Evento de click da lupa para buscar áreas
    '-------------------------------------------------------------------------------------------------
    Private Sub Area_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Area_Busca.Clicou_Lupa

        ' Selecionar uma área para o filtro
        ' ---------------------------------------------------------------------------------------
        _Tela_Pai.Controlador.Controlador_Filtro_Agenda.Detalhe_Areas.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                                                                                 "Áreas - Busca",
                                                                                 _Tela_Pai.Buscar,
                                                                                 , Area_Busca.Text,,
                                                                                 ,, "", , , New Thickness(200, 70, 200, 70), _Tela_Pai.Buscar)

    End Sub

    '-------------------------------------------------------------------------------------------------
    ' Ao clicar em gravar filtros
    '-------------------------------------------------------------------------------------------------
    Private Sub B_Gravar_Filtros_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Gravar_Filtros.Click

        ' Saving is the only action here wrapped in a handler; any exception becomes an error
        ' dialog that shows ex.Message below a fixed explanation line, instead of escaping the
        ' click event.
        Try

            ' Gravar os filtros no banco
            _Tela_Pai.Controlador.Controlador_Filtro_Agenda.Gravar_Lista()

        Catch ex As Exception

            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Erro", "Ocorreu o erro abaixo ao gravar os filtros da tela de busca." & vbCrLf & vbCrLf & ex.Message,,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, B_Gravar_Filtros)

        End Try

    End Sub

    '-------------------------------------------------------------------------------------------------
    ' Ao clicar em limpar o filtros
    '-------------------------------------------------------------------------------------------------
    Private Sub B_Limpar_Filtros_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Limpar_Filtros.Click


        ' Limpar os filtros na memória, mas não grava automaticamente as alterações no banco
        _Tela_Pai.Controlador.Controlador_Filtro_Agenda.Limpar_Propriedades()

    End Sub

    '-------------------------------------------------------------------------------------------------
    ' Filtro por Area
    '-------------------------------------------------------------------------------------------------
    Private Sub M_Area_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles M_Area.KeyDown

        ' Tab leaves the area menu by focusing the parent's Buscar control, then explicitly pushes
        ' the Text binding of Area_Busca to its source, so text typed without using the lookup
        ' still reaches the bound property.
        If e.Key = Key.Tab Then _Tela_Pai.Buscar.Focus() : Area_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

    ''' <summary>
    ''' Closing the area submenu by other means commits the same Text binding, so the typed area is
    ''' not lost when the menu is dismissed without Tab.
    ''' </summary>
    Private Sub M_Area_SubmenuClosed(sender As Object, e As System.Windows.RoutedEventArgs) Handles M_Area.SubmenuClosed

        Area_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub


    '-------------------------------------------------------------------------------------------------
    ' Filtro por data de cadastro
    '-------------------------------------------------------------------------------------------------
    Private Sub M_Data_Cadastro_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles M_Data_Cadastro.KeyDown

        ' Sair ao clicar em TAB
        If e.Key = Key.Tab Then _Tela_Pai.Buscar.Focus()

    End Sub

    ''' <summary>
    ''' Handles both SubmenuOpened and SubmenuClosed despite its name, so the registration-date
    ''' control is refreshed whenever the menu opens and again when it closes.
    ''' </summary>
    Private Sub M_Data_Cadastro_SubmenuClosed(sender As Object, e As System.Windows.RoutedEventArgs) Handles M_Data_Cadastro.SubmenuOpened,
                                                                                                             M_Data_Cadastro.SubmenuClosed

        Data_Cadastro.Atualiza_Data()

    End Sub

End Class
