' Header filter panel for a movement search screen. The non-generic base accepts only integer
' keystrokes in Sequencia and puts 0 back when the box is left empty. The generic subclass sends
' Enter in that box, F11 and the search button to the enclosing search screen's
' Buscar_Clicou_Lupa. That screen is found by walking up the visual tree and is then cached. When
' the client/supplier picker finishes, its selection, or a cleared state on cancel, is written
' into the parent controller's Cli_For filter detail.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Utilitarios_Dados

Public MustInherit Class UC_Movimento_Busca_Filtro_Cabecalho
    Inherits UserControl

    ''' <summary>
    ''' Space is blocked here because WPF text boxes do not report it through PreviewTextInput, so
    ''' the integer check below would never see it.
    ''' </summary>
    Private Sub Sequencia_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Sequencia.PreviewKeyDown
        If e.Key = Key.Space Then
            e.Handled = True
        End If
    End Sub

    Private Sub Sequencia_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Sequencia.PreviewTextInput

        ' A keystroke is cancelled whenever Verifica_Tecla_Integer returns an empty string, so
        ' only text it accepts reaches the box.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True

        End If
    End Sub

    Private Sub Sequencia_LostFocus(sender As Object, e As RoutedEventArgs) Handles Sequencia.LostFocus
        If String.IsNullOrEmpty(CType(Sequencia, TextBox).Text) Then
            ' An empty box becomes 0 on leaving focus, so the filter never searches on a blank
            ' sequence.
            CType(Sequencia, TextBox).Text = 0
        End If
    End Sub
End Class


''' <summary>
''' The type parameters fix the controller and edit-screen types, so Tela_Pai can find the exact
''' generic search screen that hosts this header.
''' </summary>
Public MustInherit Class UC_Movimento_Busca_Filtro_Cabecalho(Of Tipo_Controlador As {Classe_Movimento, IClasse_Dados_Busca_Simples, New}, Tipo_Tela As {MovementScreenBase, ITela_Edicao_Local, New})
    Inherits UC_Movimento_Busca_Filtro_Cabecalho

    Protected WithEvents _Tela_Busca_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela)
        Get
            ' Static keeps the result for this instance. The visual-tree lookup repeats on every
            ' call until it returns a screen, for example while the control is not yet attached.
            Static _parentScreen As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela)
            If _parentScreen Is Nothing Then
                _parentScreen = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela))(Me, Nothing)
            End If
            Return _parentScreen
        End Get
    End Property

    Protected Overridable Sub Prepara_Filtros_Cli_For()

        ' A new filter configuration replaces any earlier one, and then all six type flags are
        ' switched off.
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Fornecedor = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Funcionario = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Outros = False
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Revendedor = False

    End Sub

    Private Sub Sequencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Sequencia.KeyDown
        If e.Key = Key.Enter Then
            B_Buscar_Movimento_Click()
        End If
    End Sub

    Private Sub UC_Movimento_Busca_Filtro_Cabecalho_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The flag limits this block to the first Loaded event. WPF can raise Loaded again when
        ' the control is re-attached, which would move focus and run the hiding hook once more.
        Static _focusMoved As Boolean = False
        If _focusMoved = False Then
            _focusMoved = True

            MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

            Esconde_Campos_Fiscal()


        End If


    End Sub

    Private Sub UC_Movimento_Busca_Filtro_Cabecalho_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F11
                If B_Buscar_Movimento.IsEnabled Then
                    ' Focus moves to the button first, so the field being edited loses focus and
                    ' its LostFocus handling, such as Sequencia's reset to 0, runs before the
                    ' search.
                    B_Buscar_Movimento.Focus()
                    B_Buscar_Movimento_Click()
                    e.Handled = True

                End If

        End Select

    End Sub

    Private Sub B_Buscar_Movimento_Click() Handles B_Buscar_Movimento.Click
        Tela_Pai.Buscar_Clicou_Lupa()
    End Sub

    Private Sub _Tela_Busca_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Tela_Busca_Cliente.Terminou_Pesquisa

        With Tela_Pai.Controlador

            ' All three values are written between setting this flag True and setting it back to
            ' False. The final reset must stay, or the flag remains True after each pick.
            .Controlador_Filtros.Detalhe_Cli_for.Desabilita_Buscas = True

            If Cancelado Then

                ' On cancel the filter is cleared: key 0, blank text, saved value 0.
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Chave = 0
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Detalhe = ""
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Salvar = 0

            Else

                ' The selection is cast to Cli_For. Codigo becomes the key, Nome the displayed
                ' text, and Ordem the saved value.
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

            End If

            .Controlador_Filtros.Detalhe_Cli_for.Desabilita_Buscas = False

        End With

    End Sub

    ''' <summary>
    ''' Empty hook, called once from the first Loaded, for subclasses to override.
    ''' </summary>
    Protected Overridable Sub Esconde_Campos_Fiscal()

    End Sub

End Class
