' A WPF editing panel for one employee-and-date entry, driven by the controller
' `Tela_Pai.Controlador_Alterar`. When either header field loses focus with a positive employee
' value and a valid date, the controller searches, editing is switched on and a DirtyChecker
' restarts so the loaded values become its baseline. Edits make the save button enabled. Saving
' through the button or F2 calls `Gravar_Linha`, and Cancel resets the controller after a
' confirmation. The magnifier button opens an employee search, resizing the parent with
' animations, and a chosen employee is written back into `Detalhe_Funcionario`.
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados.S9DbContext
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Math
Imports S9_Excecao.Excecoes
Imports S9_Ambiente
Imports S9_Funcoes
Imports System.Windows
Imports S9_DirtyChecker

Public Class UC_Livro_Ponto_Alterar

#Region " Pesquisas "

    ''' <summary>
    ''' Declared WithEvents so `Terminou_Pesquisa` is handled below. A new instance replaces it on
    ''' every magnifier click.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

    ''' <summary>
    ''' Every handler here dereferences this, so it has to be assigned before the control receives
    ''' focus, keys or clicks.
    ''' </summary>
    Public Property Tela_Pai As Tela_Livro_Ponto
    ''' <summary>
    ''' Created only in the first `Loaded` run, so the handlers that use it rely on the control
    ''' having loaded once.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' Both header fields share this handler. Searching happens only when the employee value is
    ''' positive and the date parses. For example, an empty code gives a `Valor_Salvar` of Nothing
    ''' or 0, which takes the `Else` branch.
    ''' </summary>
    Private Sub Campos_Cabecalho_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Funcionario_Codigo.LostFocus, Data_Alteracao.LostFocus

        ' Pushes the typed code into its binding source now, so `Valor_Salvar` checked just below
        ' reflects the text rather than a stale value.
        Funcionario_Codigo.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        If Tela_Pai.Controlador_Alterar.Detalhe_Funcionario.Valor_Salvar IsNot Nothing AndAlso
           Tela_Pai.Controlador_Alterar.Detalhe_Funcionario.Valor_Salvar > 0 AndAlso
           IsDate(Data_Alteracao.Data_Selecionada) Then
            Dim erro_retornado As String = ""
            ' This is the focus target after the dialog when the failure is not a recognised
            ' required-field error.
            Dim controle_focus As Object = Funcionario_Codigo

            Try
                Tela_Pai.Controlador_Alterar.Pesquisar()
                Tela_Pai.Controlador_Alterar.Habilita_Alteracao = True
                ' Restarting after the search makes the freshly loaded values the clean state, so
                ' Gravar stays disabled until the user actually edits.
                _DChecker.Start()
                Data_Manha_Entrada.Focus()
            Catch ex As Validacao.Campo_Obrigatorio_Branco
                ' A required-field error marks the matching control with the message and makes it
                ' the control focused after the dialog closes.
                Select Case ex.Nome_Campo
                    Case "Funcionário"
                        erro_retornado = ex.Message
                        controle_focus = Funcionario_Codigo
                        Funcionario_Codigo.Mensagem_Erro = ex.Message
                    Case "Data"
                        erro_retornado = ex.Message
                        controle_focus = Data_Alteracao
                        Data_Alteracao.Mensagem_Erro = ex.Message
                End Select
            Catch ex As Exception
                erro_retornado = ex.Message
            End Try
            ' A dialog appears only when some message was captured, and `controle_focus` is handed
            ' to it as the control to focus afterwards.
            If erro_retornado <> "" Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                               "Atenção", erro_retornado,
                               Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.G,
                               Nothing, controle_focus, Nothing, "", TextAlignment.Center, False, True, False)
            End If
        Else
            ' Without both header values, editing is switched off in the controller.
            Tela_Pai.Controlador_Alterar.Habilita_Alteracao = False
        End If
    End Sub

    ''' <summary>
    ''' `Ocorreu_Erro` starts True, so any exception thrown by `Gravar_Linha` leaves the save
    ''' flagged as failed. It is cleared only after the call returns normally.
    ''' </summary>
    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao
        e.Ocorreu_Erro = True
        Dim erro_retornado As String = ""
        Dim controle_focus As Object = Button_Gravar
        Try
            Tela_Pai.Controlador_Alterar.Gravar_Linha(False)
            e.Ocorreu_Erro = False
            ' Saved values become the new baseline, so `DirtyChanged` reports clean and disables
            ' Gravar.
            _DChecker.Start()
            Data_Alteracao.Focus()
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                Case "Funcionário"
                    erro_retornado = ex.Message
                    controle_focus = Funcionario_Codigo
                    Funcionario_Codigo.Mensagem_Erro = ex.Message
                Case "Data"
                    erro_retornado = ex.Message
                    controle_focus = Data_Alteracao
                    Data_Alteracao.Mensagem_Erro = ex.Message
            End Select
        Catch ex As Exception
            erro_retornado = ex.Message
        End Try
        If erro_retornado <> "" Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                           "Atenção", erro_retornado,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.G,
                           Nothing, controle_focus, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub
    ''' <summary>
    ''' The key is marked handled up front, so F2 is consumed even when Gravar is disabled. Every
    ''' other key is released for normal routing.
    ''' </summary>
    Private Sub UC_Livro_Ponto_Alterar_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Input.Key.F2
                If Button_Gravar.IsEnabled Then
                    Button_Gravar.Gravar(False)
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub UC_Livro_Ponto_Alterar_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across `Loaded` events. The focus call runs on every
        ' load, but the setup below runs only once.
        Static pPrimeiraVez As Boolean
        Data_Alteracao.Focus()

        If pPrimeiraVez Then Exit Sub

        pPrimeiraVez = True
        _DChecker = New DirtyChecker()
        ' Only edits inside `Grid_Lancamento` are tracked.
        _DChecker.Container = Grid_Lancamento
        _DChecker.Start()
        _DChecker.Forcar_Carregar(True)
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled exactly while tracked fields differ from the baseline.
        Button_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Cancelar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Cancelar.Click
        ' Leaves without changes when `Confirma_Cancelar_Alteracoes` returns False. Otherwise it
        ' resets the line, disables editing and restarts tracking from the empty state.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Tela_Pai.Controlador_Alterar.Nova_Linha(True)
        Tela_Pai.Controlador_Alterar.Habilita_Alteracao = False
        Funcionario_Codigo.Focus()
        _DChecker.Start()
    End Sub

    Private Sub Funcionario_Codigo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Funcionario_Codigo.Clicou_Lupa
        ' The first argument is the window title, and three template names are passed as the
        ' search views.
        _Pesquisa_Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                      {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                      "Estilo_Expander_Busca_Outros", "Estilo_Borda_Externa_Outros",
                                      "Nome", New Tela_Funcionarios_Busca_Filtro(),
                                      Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                      Ambiente.Versao_Shop.Normal, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        ' Photo search is on only while the "Busca_Completa_Funcionarios" template is active.
        ' Switching to either other template turns it off.
        AddHandler _Pesquisa_Funcionario.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                _Pesquisa_Funcionario.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
            End Sub

        ' The nearest Window ancestor. It is resized only when it is a `JaltaRioJanela_Host`.
        Dim local_final_pai As Window = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing)
        Dim localinicial_pai As FrameworkElement = Tela_Pai
        ' Height animates first, then width. The search is opened inside the width animation's
        ' completion, so it appears only once `Tela_Pai` has reached the search screen's minimum
        ' size.
        Animar_Altura(localinicial_pai, localinicial_pai.ActualHeight, _Pesquisa_Funcionario.Altura_Minima, Nothing, 100, 0,
                      Sub()
                          localinicial_pai.Height = _Pesquisa_Funcionario.Altura_Minima
                          ' The host window is resized only when it is a JaltaRioJanela_Host;
                          ' otherwise only Tela_Pai changes size.
                          If TypeOf local_final_pai Is JaltaRioJanela_Host Then
                              local_final_pai.Width = _Pesquisa_Funcionario.Largura_Minima
                          End If
                      End Sub, False)
        Animar_Largura(localinicial_pai, localinicial_pai.ActualWidth, _Pesquisa_Funcionario.Largura_Minima, Nothing, 100, 0,
                       Sub()
                           ' Opacity is set to 0 before `Abrir_Selecao`, and `Exibir` follows
                           ' immediately.
                           _Pesquisa_Funcionario.Opacity = 0
                           ' The current code text is passed in as the initial search input.
                           _Pesquisa_Funcionario.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Data_Alteracao, Funcionario_Codigo.Text,
                                                               New Thickness(10), Funcionario_Codigo, False, True, True, True, True)
                           _Pesquisa_Funcionario.Exibir(100, 0, Nothing, True)
                           localinicial_pai.Width = _Pesquisa_Funcionario.Largura_Minima
                           If TypeOf local_final_pai Is JaltaRioJanela_Host Then
                               local_final_pai.Height = _Pesquisa_Funcionario.Altura_Minima
                           End If
                       End Sub, False)

    End Sub
    ''' <summary>
    ''' `Tela_Pai` is animated back to its MinHeight and MinWidth whether or not the search was
    ''' cancelled. The host window itself is not resized here.
    ''' </summary>
    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionario.Terminou_Pesquisa

        Dim local_final_pai As Window = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing)
        Dim Localinicial_pai As FrameworkElement = Tela_Pai
        Animar_Altura(Localinicial_pai, Localinicial_pai.ActualHeight, Tela_Pai.MinHeight, Nothing, 100, 0,
                      Sub()
                          Localinicial_pai.Height = Tela_Pai.MinHeight
                      End Sub, True)
        Animar_Largura(Localinicial_pai, Localinicial_pai.ActualWidth, Tela_Pai.MinWidth, Nothing, 100, 0,
                       Sub()
                           Localinicial_pai.Width = Tela_Pai.MinWidth
                       End Sub, True)

        If Not Cancelado Then
            If Not Entidade_Selecionada Is Nothing Then
                With Tela_Pai.Controlador_Alterar.Detalhe_Funcionario
                    ' All three values change between `Desabilita_Buscas` True and False, so
                    ' whatever that flag governs is off while they are updated together.
                    .Desabilita_Buscas = True
                    ' `Ordem` becomes `Valor_Salvar`, the value the header check tests for being
                    ' greater than 0. `Codigo` is the key and `Apelido` the shown detail.
                    .Valor_Salvar = Entidade_Selecionada.Ordem
                    .Valor_Chave = Entidade_Selecionada.Codigo
                    .Valor_Detalhe = Entidade_Selecionada.Apelido
                    .Desabilita_Buscas = False
                End With
            End If
        End If
    End Sub
End Class
