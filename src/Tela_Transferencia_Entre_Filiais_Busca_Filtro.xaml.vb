' Drives a filter panel for inter-branch transfer searches that sits inside a generic
' simple-search screen. The panel finds that host screen by walking up the visual tree once and
' caching it. Save and clear actions are passed on to the host's filter controller. Tab on the
' date and confirming-user menus moves focus to the host's search button. A nested employee search
' fills the confirming-user filter detail once an employee is picked.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports System.ComponentModel
Imports S9_Ambiente
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class Tela_Transferencia_Entre_Filiais_Busca_Filtro_Completo

#Region "Variáveis Locais"

    Private _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)
    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler is attached again to each new instance
    ''' assigned on a magnifier click.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

#Region "Propriedades"

    Public ReadOnly Property Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)
        Get
            ' Lazy lookup that starts at the nearest UIElement parent of this panel and searches
            ' upward for the typed host screen. The result is cached, so later calls skip the tree
            ' walk.
            If _Tela_Busca Is Nothing Then _Tela_Busca = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais))(Arvore_Visual.Localiza_Visual_Parent(Of UIElement)(Me, Nothing), Nothing)
            Return _Tela_Busca
        End Get
    End Property

#End Region

    Private Sub MenuItem_Data_Cadastro_KeyDown(sender As Object, e As KeyEventArgs) Handles MenuItem_Data_Cadastro.KeyDown
        If e.Key = Key.Tab Then
            Tela_Busca.Buscar.Focus()
            ' Typed text is stored as the selected date only when it parses as a date; otherwise
            ' the selection is cleared.
            If IsDate(Data_Cadastro.Text) Then
                Data_Cadastro.Data_Selecionada = CDate(Data_Cadastro.Text)
            Else
                Data_Cadastro.Data_Selecionada = Nothing
            End If
            ' Marking the key as handled stops the default Tab navigation from moving focus away
            ' from the search button that was just focused.
            e.Handled = True
        End If
    End Sub

    Private Sub Menu_Usuario_Confirmou_KeyDown(sender As Object, e As KeyEventArgs) Handles Menu_Usuario_Confirmou.KeyDown
        If e.Key = Key.Tab Then
            Tela_Busca.Buscar.Focus()
            e.Handled = True
        End If
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Tela_Busca.Controlador.Controlador_Filtro.Gravar_Lista()
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        ' Clearing is followed by saving, so the emptied filter state is stored as well.
        Tela_Busca.Controlador.Controlador_Filtro.Limpa_Propriedades()
        Tela_Busca.Controlador.Controlador_Filtro.Gravar_Lista()
    End Sub

    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        If Cancelado = False Then
            ' A confirmed search with no selected employee leaves the filter unchanged.
            If Entidade_Selecionada Is Nothing Then Exit Sub
            ' The employee's order, code and nickname go into the save, key and display values.
            ' These assignments are wrapped between setting Desabilita_Buscas to True and back to
            ' False.
            Tela_Busca.Controlador.Controlador_Filtro.Detalhe_Usuario_Confirmou.Desabilita_Buscas = True
            Tela_Busca.Controlador.Controlador_Filtro.Detalhe_Usuario_Confirmou.Valor_Salvar = Entidade_Selecionada.Ordem
            Tela_Busca.Controlador.Controlador_Filtro.Detalhe_Usuario_Confirmou.Valor_Chave = Entidade_Selecionada.Codigo
            Tela_Busca.Controlador.Controlador_Filtro.Detalhe_Usuario_Confirmou.Valor_Detalhe = Entidade_Selecionada.Apelido
            Tela_Busca.Controlador.Controlador_Filtro.Detalhe_Usuario_Confirmou.Desabilita_Buscas = False
        End If
    End Sub

    Private Sub Func_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Func_Busca.Clicou_Lupa
        ' A new employee search window is built on every magnifier click and replaces the previous
        ' one.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        ' Photo search is on only while the complete employee template is active; switching to any
        ' other template turns it off.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
        ' Opens over the host screen, using the text already typed in Func_Busca as the starting
        ' search.
        _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Busca.Tela_Raiz, Tela_Busca.Tela_Em_Si, Tela_Busca.Buscar, Func_Busca.Text, New Thickness(45, 40, 45, 40), Tela_Busca.Buscar, False, True, True, True, True)
    End Sub

    Private Sub M_Func_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Func.SubmenuClosed
        ' Forces the text box value into its bound source, so text typed without losing focus
        ' still reaches the filter.
        Func_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub MenuItem_Data_Cadastro_VisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles MenuItem_Data_Cadastro.IsVisibleChanged
        ' Only a transition to hidden refreshes the date control.
        If CBool(e.NewValue) = True Then Exit Sub
        Data_Cadastro.Atualiza_Data()
    End Sub
End Class

Partial Public Class Tela_Transferencia_Entre_Filiais_Busca_Filtro_Simples

End Class
