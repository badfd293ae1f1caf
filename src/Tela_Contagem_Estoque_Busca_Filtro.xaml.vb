' Filter panel for the stock-count search screen. Its buttons save or clear the filter held by the
' host screen's Controlador_Filtro. Its menus refresh a date or push typed employee text into that
' filter. Every handler reaches the host search screen through Tela_Busca, which finds that screen
' by walking up the visual tree and caches it, so the panel only works once it sits inside that
' screen. Clicking the employee lookup opens a separate employee search screen, and when that
' search ends the chosen employee is copied into the filter's Detalhe_Funcionario.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports System.Windows.Controls.Primitives
Imports JaltaRio_Funcoes

Public Class StockCountFilterScreen

    ''' <summary>
    ''' Controla o Tela_Funcionarios pesquisado por Busca
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)


    ''' <summary>
    ''' Unlike Tela_Busca, this is not cached: every read runs the ancestor search again to find the
    ''' Window that contains the panel.
    ''' </summary>
    Public ReadOnly Property Janela_Pai As Window
        Get
            Return Localiza_Visual_Parent(Of Window)(Me)
        End Get
    End Property

    ''' <summary>
    ''' Tela principal a qual tela de filtros é ligada.
    ''' </summary>
    Public ReadOnly Property Tela_Busca() As Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque_Detalhe, Classe_Contagem_Estoque, Tela_Contagem_Estoque)
        Get
            ' The Static local keeps its value between reads on the same instance. The ancestor
            ' search therefore runs until it first finds a screen, and that screen is reused from
            ' then on. While nothing is found, each read searches again.
            Static _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque_Detalhe, Classe_Contagem_Estoque, Tela_Contagem_Estoque)

            If _Tela_Busca Is Nothing Then
                ' The search for the screen type starts from the element returned by the UIElement
                ' lookup, not from the panel itself. The generic arguments must match the host
                ' exactly, with Contagem_Estoque_Detalhe as the third, or no ancestor qualifies.
                _Tela_Busca = Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque_Detalhe, Classe_Contagem_Estoque, Tela_Contagem_Estoque))(Localiza_Visual_Parent(Of UIElement)(Me))
            End If

            Return _Tela_Busca
        End Get
    End Property

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        ' Saving is delegated entirely to the host's filter controller, so this panel holds no
        ' filter state of its own.
        Me.Tela_Busca.Controlador.Controlador_Filtro.Gravar_Lista()
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Me.Tela_Busca.Controlador.Controlador_Filtro.Limpa_Propriedades()
    End Sub

    Private Sub MenuItem_Data_Cadastro_KeyDown(sender As Object, e As KeyEventArgs) Handles MenuItem_Data_Cadastro.KeyDown
        ' Tab is intercepted so that focus jumps to the host's Buscar control. Setting Handled
        ' stops the default Tab navigation from moving focus somewhere else.
        If e.Key = Key.Tab Then
            Me.Tela_Busca.Buscar.Focus()
            e.Handled = True
        End If
    End Sub

    Private Sub MenuItem_Data_Cadastro_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Data_Cadastro.SubmenuClosed
        ' Runs each time the date submenu closes, so the date control is refreshed after the user
        ' leaves the menu.
        Me.Data_Cadastro.Atualiza_Data()
    End Sub

    Private Sub Menu_Item_Usuario_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Func.SubmenuClosed
        ' Forces the current Func_Busca text into its bound source when the menu closes. The
        ' filter then holds what was typed even if the binding had not pushed it yet.
        Me.Func_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub Menu_Item_Usuario_KeyDown(sender As Object, e As KeyEventArgs) Handles Menu_Item_Usuario.KeyDown
        ' Same Tab redirect as the date menu, applied to the employee menu.
        If e.Key = Key.Tab Then
            Me.Tela_Busca.Buscar.Focus()
            e.Handled = True
        End If
    End Sub
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        ' A cancelled search, or a finished one with no selected employee, leaves the filter
        ' unchanged.
        If Cancelado = False Then

            If Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If

            ' The three values are written only while Desabilita_Buscas is True, and it is set
            ' back to False afterwards. Keep any new assignments between these two lines.
            Me.Tela_Busca.Controlador.Controlador_Filtro.Detalhe_Funcionario.Desabilita_Buscas = True

            With Me.Tela_Busca.Controlador.Controlador_Filtro.Detalhe_Funcionario

                .Valor_Salvar = Entidade_Selecionada.Ordem 'Funcionario será salvo
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido

            End With

            Me.Tela_Busca.Controlador.Controlador_Filtro.Detalhe_Funcionario.Desabilita_Buscas = False

        End If

    End Sub

    Private Sub Func_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Func_Busca.Clicou_Lupa

        ' A new employee search screen is built on every click and replaces the field. Because the
        ' field is WithEvents, Terminou_Pesquisa is handled for whichever instance is current. Of
        ' the three template names passed, only Busca_Completa_Funcionarios turns on photo search
        ' through the handler below.
        Me._Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                                              New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                              "Estilo_Expander_Busca_Movimento",
                                                                                                                                              "Estilo_Borda_Externa_Movimento",
                                                                                                                                              "Nome",
                                                                                                                                              New Tela_Funcionarios_Busca_Filtro,
                                                                                                                                              Nothing,
                                                                                                                                              Nothing,
                                                                                                                                              False,
                                                                                                                                              False,
                                                                                                                                              Nothing,
                                                                                                                                              "",
                                                                                                                                              "Últimos Acessados",
                                                                                                                                              Nothing,
                                                                                                                                              True,
                                                                                                                                              Nothing,
                                                                                                                                              False,
                                                                                                                                              Ambiente.Versao_Shop.Todas,
                                                                                                                                              New Classe_Funcionarios(False, False),
                                                                                                                                              Nothing,
                                                                                                                                              Nothing,
                                                                                                                                              "",
                                                                                                                                              Nothing)

        ' Pesquisar_Fotos is True only for Busca_Completa_Funcionarios. For example, switching to
        ' Busca_Media_Funcionarios sets it back to False. The handler is attached to each new
        ' instance.
        AddHandler Me._Pesquisa_Funcionarios.Alterou_Template, Sub(send, Nome_Template)
                                                                   Me._Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                                               End Sub

        ' Opens the selection over the host screen, passing the current Func_Busca text and the
        ' host's Buscar control in two of the argument positions.
        Me._Pesquisa_Funcionarios.Abrir_Selecao(Me.Tela_Busca.Tela_Raiz, Me.Tela_Busca.Tela_Em_Si, Me.Tela_Busca.Buscar, Me.Func_Busca.Text, New Thickness(30, 25, 30, 25), Me.Tela_Busca.Buscar, False, True, True, True, True)

    End Sub

End Class
