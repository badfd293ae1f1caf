' Drives a WPF data-entry screen for second-level chart-of-accounts records, where each record has
' a code, a name and a link to a level-1 plan. A lazily created Classe_Plano_Contas2 controller is
' the DataContext and holds the current record (Linha), while a dirty checker watches Grid_Dados
' and enables B_Gravar only while there are unsaved changes. Typing a code and leaving the field
' loads that record through Acha1, and picking from the list does the same by Ordem. Saving goes
' through B_Gravar's Valida_Gravacao event: a permission check, then Gravar_Linha, then logging.
' The _Carregando flag links Codigo_LostFocus to that save handler, and searches raise
' Pesquisa_Concluida, whose handler queues the result handling on the UI dispatcher.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Excecao.Excecoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados.S9DbContext
Imports S9_Ambiente.Enumerador

Partial Public Class Tela_Plano_Contas_Nivel2_Basico
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    '#######################################################################################################################################################################    

#Region "Definições"

    ''' <summary>
    ''' Identifies this screen to the help system (F1) and to every entry written by Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum() As Enumerador.Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Plano_Contas_2
        End Get
    End Property

    Private _Editando As Boolean = False
    ''' <summary>
    ''' Watches the edit controls for changes and raises DirtyChanged to toggle B_Gravar; Start is
    ''' called again after each load, save, new record and delete.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' Declared WithEvents so the controller's Pesquisa_Concluida event can be handled here.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Plano_Contas2
    ''' <summary>
    ''' Waiting indicator created by Pesquisar_Planos for each search.
    ''' </summary>
    Private _Espera_Pesquisa As S9_Funcoes.Espera_Circular
#End Region

    '#######################################################################################################################################################################    

#Region "Construtor"

    Public Sub New()

        ' Essa chamada é necessária para inicializar o design da tela
        InitializeComponent()

        ' Inclua quaisquer inicializações após a chamada inicializar componente().
        _DChecker = New S9_DirtyChecker.DirtyChecker
        ' Limits change tracking to the controls inside Grid_Dados, so the filter and list do not
        ' mark the record as changed.
        _DChecker.Container = Grid_Dados

        ' Reading Controlador here creates the controller; over the internet, fewer records are
        ' fetched per page.
        If S9_Ambiente.Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
            Controlador.Qtde_Por_Pagina = S9_Ambiente.Ambiente.Sistema.Qtde_Registros_Ler_Internet
        End If

        ' The filter starts invisible and is faded in or out by the expander's Expanded and
        ' Collapsed handlers.
        Filtro.Opacity = 0
        ' Bindings on the screen resolve against this controller instance, which the Controlador
        ' property keeps for the screen's lifetime.
        Me.DataContext = Controlador

        ' In fiscal mode the delete button is hidden entirely.
        If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then
            B_Apagar.Visibility = Visibility.Collapsed
        End If

    End Sub


#End Region

    '#######################################################################################################################################################################

#Region "Generalização"

    Public ReadOnly Property Controlador() As Classe_Plano_Contas2
        Get
            ' Lazy creation; the constructor's first access creates the instance that later code
            ' reaches directly through _Controlador.
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Plano_Contas2
            End If

            Return _Controlador
        End Get
    End Property

#Region "Eventos comuns a todos os campos"

    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus

        ' Duplicate names are checked only for new records (Ordem 0); editing an existing record
        ' skips the check.
        If Not Controlador.Linha.Ordem = 0 Then
            Return
        End If

        ' Returns the code of another record that already uses this name, or 0 when the name is
        ' free.
        Dim Codigo_Existente As Long = Controlador.Busca_Nome_Repetido(Nome.Text)

        If Not Codigo_Existente = 0 Then
            ' Only a warning: saving is not blocked, and Valida_Gravacao shows this text in a
            ' dialog after a successful save.
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & CStr(Codigo_Existente) & "."
        Else
            Nome.Mensagem_Atencao = ""
        End If
    End Sub

#End Region

#End Region

    '#######################################################################################################################################################################

#Region "Tela"

    Private Sub Tela_PlanoContas_Nivel1_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Static flag so that initialisation runs once even if Loaded fires again when the element
        ' is reattached to the visual tree.
        Static Ja_Carregou As Boolean = False

        If Ja_Carregou Then Return
        Ja_Carregou = True

        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        ' Val of an empty code gives 0, so on first load focus goes to the code field if it is
        ' enabled.
        Setar_Foco(Val(Codigo.Text))

        _DChecker.Start()

    End Sub

    Private Sub Tela_Plano_Contas_Nivel1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset only in the non-Ctrl Case Else, so while Ctrl is held
        ' every key stays handled, not only Ctrl+P.
        e.Handled = True

        If JaltaRio_Funcoes.Teclado.IsKeyDown(Keyboard.PrimaryDevice, JaltaRio_Funcoes.Teclado.Teclas_Sistema.CTRL) Then

            Select Case e.Key

                Case Key.P
                    ' Ctrl+P fills in the next code, only while the code field is editable and
                    ' still empty.
                    If Codigo.IsEnabled AndAlso String.IsNullOrWhiteSpace(Codigo.Text) Then
                        Codigo_Clicou_Proximo_Codigo(sender, e)
                    End If

            End Select

        Else

            Select Case e.Key

                Case Key.F1
                    S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

                Case Key.F2
                    ' F2 moves focus to the save button before saving, so any field still being
                    ' edited loses focus and runs its LostFocus logic first.
                    If B_Gravar.IsEnabled Then
                        B_Gravar.Focus()
                        B_Gravar.Gravar()
                    End If

                ' F3 toggles focus: from the filter back to the edit fields, or otherwise opens
                ' the list and moves focus to the filter.
                Case Key.F3

                    If Filtro.IsFocused Then
                        If Codigo.IsEnabled Then
                            Codigo.Focus()
                        ElseIf Nome.IsEnabled Then
                            Nome.Focus()
                        End If
                    Else

                        If Expander_Cadastrados.IsExpanded = False Then
                            Expander_Cadastrados.IsExpanded = True
                        End If

                        If Filtro.IsEnabled Then
                            Filtro.Focus()
                        End If
                    End If

                Case Key.F5
                    If B_Novo.IsEnabled Then B_Novo_Click()

                ' Escape closes through the control buttons, which raises Antes_Fechar and so asks
                ' about unsaved changes.
                Case Key.Escape
                    If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()

                Case Else
                    e.Handled = False

            End Select
        End If
    End Sub

#End Region

    '#######################################################################################################################################################################

#Region "Campos"

    Private Sub Filtro_Clicou_Lupa() Handles Filtro.Clicou_Lupa

        ' Over the internet an empty filter is refused with a field error; locally the search runs
        ' with whatever text is present.
        If Trim(Filtro.Text) = "" And Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
            Filtro.Mensagem_Erro = "Campo de filtro deve ser preenchido quando o sistema está sendo utilizado via internet."
            Filtro.Focus()
        Else
            Pesquisar_Planos(Filtro.Text)
        End If

    End Sub

#End Region

    '#######################################################################################################################################################################

#Region "Codigo"

    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput

        ' The helper returns an empty string for characters that are not allowed in an integer,
        ' and marking the input handled discards them.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If

    End Sub

    Private Sub Codigo_Clicou_Proximo_Codigo(sender As Object, e As RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo

        ' After generating the next code, LostFocus is run by hand so the new code goes through
        ' the same load and validation path as a typed one.
        Proximo_Codigo()
        Codigo_LostFocus(sender, e)

    End Sub

    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus

        ' Exits for a locked field, non-numeric text or a code below 1; because Or is not
        ' short-circuiting, all three tests are evaluated.
        If Not Codigo.IsEnabled Or Not IsNumeric(Codigo.Text) Or Val(Codigo.Text) < 1 Then Return

        Dim _Codigo_Int As Integer
        ' When focus left the code field for a button, the action depends on which button took it.
        If TypeOf Keyboard.FocusedElement Is Button Then
            Dim Controle As String = CType(Keyboard.FocusedElement, Button).Name
            Select Case Controle

                ' Moving to "new" skips the lookup, since the form is about to be cleared anyway.
                Case B_Novo.Name
                    Return

                ' Moving to save: if the typed code already exists, _Carregando is raised and the
                ' record is loaded below, and Valida_Gravacao then cancels that one save; if the
                ' code is free, the flag is cleared and the save goes ahead.
                Case B_Gravar.Name
                    _Carregando = True
                    If Controlador.Busca_Codigo_Repitido(Val(Codigo.Text)) Then
                        Exit Select
                    End If
                    _Carregando = False
                    Return

            End Select
        End If

        If Not IsNumeric(Codigo.Text) Then Return
        If Val(Codigo.Text) < 0 Then Return

        ' Implicit conversion of the field text to Integer; the numeric checks above guard it.
        _Codigo_Int = Codigo.Text
        ' Pushes the typed text into the bound record before the lookup replaces it.
        Codigo.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        ' When the code exists the record is loaded: the code field is locked, tracking restarts
        ' from the loaded values, and fixed records get the fixed animation and a read-only grid.
        ' For example, code 12 with Fixo True leaves Grid_Dados disabled.
        If Controlador.Acha1(_Codigo_Int, False) Then
            Codigo.IsEnabled = False
            _DChecker.Start()

            Animar_Fixo(Controlador.Linha.Fixo)

            Grid_Dados.IsEnabled = Not Controlador.Linha.Fixo

            ' A positive code sends focus to Nome, or to B_Novo when the grid is read-only.
            Setar_Foco(_Codigo_Int)

            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                Grava_Log("Buscou um registro - Código " & CStr(Controlador.Linha.Codigo), Tipo_Log.Consulta)
            End If
        End If

    End Sub

#End Region

    '#######################################################################################################################################################################

#Region "Tela"

    Private Sub Tela_Cadastro_Basicos_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Any resize collapses the record list, which also fades out and disables the filter.
        Expander_Cadastrados.IsExpanded = False
    End Sub

#Region "Controle"

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button's enabled state follows the dirty flag directly.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles B_Gravar.IsEnabledChanged
    End Sub

    Private _Carregando As Boolean = False

    'Este evento gerencia o foco e referencia de codigos
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' Default focus target for errors that cannot be tied to a field.
        Dim Controle_Com_Erro As Control = B_Novo
        Try
            Dim Tipo_Funcao_Seguranca As Classe_Segurancas.Tipo_Funcao
            ' Ordem 0 marks a record never saved; this decides between include and alter
            ' permission and the wording of the log entry.
            Dim Incluindo_Novo_Registro As Boolean = Controlador.Linha.Ordem = 0

            'Se tá incluindo é o direito 1, se está alterando é o 2... Tipo_Funcao é o nome do enumerador de funções, que determina se o usuário pode, ou não, acessar o botão.
            Tipo_Funcao_Seguranca = If(Incluindo_Novo_Registro, Classe_Segurancas.Tipo_Funcao.Incluir, Classe_Segurancas.Tipo_Funcao.Alterar)

            ' On refusal the save is flagged as failed and nothing else runs.
            If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Plano_Contas2", Tipo_Funcao_Seguranca, B_Gravar) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' Consumes the flag set by Codigo_LostFocus: the click that only loaded an existing
            ' record is reported as failed, so nothing is saved, and the flag is cleared for the
            ' next attempt.
            If _Carregando Then
                _Carregando = False
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' Validation failures from the controller arrive as the exceptions caught below, each
            ' one mapped to a field.
            Controlador.Gravar_Linha()

            If Not Nome.Mensagem_Atencao = String.Empty Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Nome.Mensagem_Atencao, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Medio, , Nome)
            End If

            ' After saving, the code is locked, focus returns to B_Novo and tracking restarts, so
            ' B_Gravar is disabled until the next edit.
            Codigo.IsEnabled = False
            B_Novo.Focus()
            _DChecker.Start()

            ' Clears the error messages on the controls of the whole screen, not only the grid.
            Limpa_Mensagens_Erro(Me)

            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                Dim Tipo_Log_Alterado As String = IIf(Incluindo_Novo_Registro, "Gravou um novo registro", "Alterou um registro")
                Grava_Log(Tipo_Log_Alterado & " - Código " & CStr(Controlador.Linha.Codigo), Tipo_Log.Gravacao)
            End If

            ' A second entry goes to the sync log, separate from the screen log written by
            ' Grava_Log.
            If Incluindo_Novo_Registro Then
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.SYNC_NUVEM, S9_Classe_Dados.Util.Log.Enum.Telas.PLANO_CONTAS_2, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.INCLUIR, "Gravou o registro " & CStr(Controlador.Linha.Codigo))
            Else
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.SYNC_NUVEM, S9_Classe_Dados.Util.Log.Enum.Telas.PLANO_CONTAS_2, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.INCLUIR, "Alterou o registro " & CStr(Controlador.Linha.Codigo))
            End If

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            ' Maps the field name in the exception to its control; a name not listed leaves B_Novo
            ' as the focus target and sets no field message.
            Select Case ex.Nome_Campo
                Case "Plano de Contas Nível 1"
                    Controle_Com_Erro = Plano1
                    Plano1.Mensagem_Erro = ex.Message
                Case "Código"
                    Controle_Com_Erro = Codigo
                    Codigo.Mensagem_Erro = ex.Message
                Case "Nome"
                    Controle_Com_Erro = Nome
                    Nome.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Medio, , Controle_Com_Erro)

        Catch ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            e.Ocorreu_Erro = True
            Codigo.Mensagem_Erro = ex.Frase_Geral_Codigo
            Dim ssd As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Frase_Geral_Codigo, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Medio, , Codigo)

        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Medio, , Controle_Com_Erro)
        End Try

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when the user declines to discard pending changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click

        ' The user must agree to discard unsaved edits; tracking is paused while the controller
        ' swaps in a blank record and restarted once the form is ready.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub
        _DChecker.Pausado = True

        _Controlador.Nova_Linha()

        Limpa_Mensagens_Erro(Grid_Dados)
        Codigo.IsEnabled = True
        ' A new record never shows the fixed state.
        Animar_Fixo(False)

        Grid_Dados.IsEnabled = Not Controlador.Linha.Fixo

        Codigo.Focus()

        _DChecker.Start()

    End Sub

#End Region

#End Region

    '#######################################################################################################################################################################

#Region "Pesquisa"

    Private Sub Lista_Cadastrados_Alterou_Ordenacao(sender As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles Lista_Cadastrados.Alterou_Ordenacao

        ' Only template columns can have their cell template swapped.
        If Not TypeOf (e.Coluna) Is JaltaRioControls.JaltaRioDataGridColuna_Template Then
            Exit Sub
        End If
        Dim Coluna As JaltaRioControls.JaltaRioDataGridColuna_Template = e.Coluna

        ' The level-1 column highlights either the code or the name, depending on which member the
        ' list is now sorted by.
        Select Case e.Coluna.Header

            Case "Plano Nivel 1"
                If e.SortMemberPath = "Codigo_Plano_Contas1" Then
                    Coluna.CellTemplate = FindResource("Template_Plano_Contas_1_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = FindResource("Template_Plano_Contas_1_Destaque_Nome")
                End If

        End Select

    End Sub

    Private Sub Lista_Cadastrados_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Lista_Cadastrados.MouseUp
        Dim linha As Plano_Contas2 = Lista_Cadastrados.SelectedItem
        ' Ignores clicks on the record already loaded when it has no pending changes, then asks
        ' before discarding any edits.
        If linha Is Nothing OrElse (linha.Ordem = Controlador.Linha.Ordem AndAlso Not B_Gravar.IsEnabled) Then Return
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Return
        Selecionar_Item_da_Lista()
    End Sub

    Private Sub Selecionar_Item_da_Lista()

        Dim linha As Plano_Contas2 = Lista_Cadastrados.SelectedItem
        If linha Is Nothing Then Exit Sub
        ' Loads by Ordem with True as the second argument, unlike the code-field path, which
        ' passes False.
        _Controlador.Acha1(linha.Ordem, True)

        Animar_Fixo(Controlador.Linha.Fixo)

        Grid_Dados.IsEnabled = Not Controlador.Linha.Fixo

        _DChecker.Start()

        Codigo.IsEnabled = False
        Limpa_Mensagens_Erro(Grid_Dados)

        If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log Then
            Grava_Log("Buscou um registro - Código " & CStr(Controlador.Linha.Codigo), Tipo_Log.Consulta)
        End If

    End Sub

    Private Sub Lista_Cadastrados_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Cadastrados.SelectionChanged

        ' Setting SelectedIndex to -1 below raises this event again, and this guard ends that
        ' second call.
        If Lista_Cadastrados.SelectedIndex < 0 Then Return
        ' When the user keeps their edits, the selection is cleared so the list does not point at
        ' a record other than the one being edited.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then
            Lista_Cadastrados.SelectedIndex = -1
            e.Handled = True
            Return
        End If
        Selecionar_Item_da_Lista()

    End Sub

    Private Sub Expander_Cadastrados_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander_Cadastrados.Collapsed
        ' Fades the filter out and disables it so F3 and typing cannot reach it while the list is
        ' hidden.
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Filtro, 1, 0)
        Filtro.IsEnabled = False

        Filtro.ToolTip = Nothing
        Setar_Foco()
    End Sub

    Private Sub Expander_Cadastrados_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander_Cadastrados.Expanded

        Filtro.IsEnabled = True

        ' Over the internet, the limited-search tooltip is shown and focus goes to the filter, and
        ' no search runs until the user clicks the magnifier; locally the list is refreshed at
        ' once.
        If Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
            Filtro.ToolTip = "Sistema sendo utilizado via internet, busca limitada."
            Filtro.Focus()
        End If

        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Filtro, 0, 1)
        If Not Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
            Pesquisar_Planos(Filtro.Text)
        End If

    End Sub

    Private Sub _Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        ' The completion may come from another thread, so its handling is queued on this screen's
        ' dispatcher instead of touching controls here.
        e.Handled = True
        Me.Dispatcher.BeginInvoke(New UiCallback(Sub() terminou_Pesquisar(e)))

    End Sub

#End Region

    '#######################################################################################################################################################################

#Region "Plano_contas1"

    Private Sub Plano1_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Plano1.Clicou_Lupa

        ' Opens the level-1 plan search prefilled with the text in Plano1, with Plano1 as both the
        ' target and the control that gets focus back.
        Controlador.Detalhe_Plano_Contas1.Selecionar(Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 1 - Busca", Plano1, , Plano1.Text, , , , , , , , Plano1)

    End Sub

#End Region

    '#######################################################################################################################################################################

#Region "Apagar"

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        ' Permission is checked before anything is shown.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Plano_Contas2", Classe_Segurancas.Tipo_Funcao.Apagar, B_Apagar) Then
            Exit Sub
        End If

        ' Saved records marked fixed cannot be deleted; a new record (Ordem 0) passes this test.
        If Controlador.Linha.Ordem > 0 AndAlso Controlador.Linha.Fixo Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Esse plano não pode ser apagado.", , , False, , Tamanhos_Dialogo_Modal.Medio, , B_Apagar)
            Exit Sub
        End If

        ' The dialog does not block; the answer arrives in ao_Apagar_Concluido, with "Não" as the
        ' default button.
        Dim d As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")

        AddHandler d.Dialogo_Concluido, AddressOf ao_Apagar_Concluido

    End Sub

    Private Sub ao_Apagar_Concluido(d As Dialogo, args As Dialogo_Concluido_EventArgs)
        If d.Botao_Selecionado = "Não" Then
            B_Apagar.Focus()
            Exit Sub
        End If

        Dim CodigoApagado As Integer

        Try
            ' Code and description are captured before deletion so both log entries describe the
            ' removed record.
            CodigoApagado = Controlador.Linha.Codigo

            Dim Log = "Ordem:" & Controlador.Linha.Ordem & " Código:" & Controlador.Linha.Codigo & " Nome:" & Controlador.Linha.Nome

            _Controlador.Apagar_Linha()

            Grava_Log("Apagou registro: " & CStr(CodigoApagado), Tipo_Log.Delecao)

            S9_Classe_Dados.Util.Log.Log.Escrever(Util.Log.Enum.Modulo.SYNC_NUVEM, S9_Classe_Dados.Util.Log.Enum.Telas.PLANO_CONTAS_2, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.EXCLUIR, Log)

            ' Tracking restarts, then the same flow as the "new" button leaves a blank record
            ' ready for input.
            _DChecker.Start()
            B_Novo_Click()
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Medio, , Codigo)
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Medio, , B_Apagar)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Medio, , B_Apagar)
        End Try
    End Sub


#End Region

    '#######################################################################################################################################################################

#Region "Telas"

    Private Sub Pesquisar_Planos(ByVal Texto As String)

        ' A new waiting indicator is shown for each search; Pesquisar returns and the results
        ' arrive later through Pesquisa_Concluida.
        _Espera_Pesquisa = New S9_Funcoes.Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Pesquisa, Tela_Raiz, Tela_Em_Si, True)

        Controlador.Pesquisar(Texto)

    End Sub

#End Region

    '#######################################################################################################################################################################

#Region "Funções de uso comum"

#Region "Campos"

    ''' <summary>
    ''' Focus rule: a positive code means a record is loaded, so focus goes to Nome or B_Novo;
    ''' otherwise the first enabled of Codigo, Nome, B_Novo. For example, Setar_Foco(0) on a new
    ''' record focuses Codigo.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False)
        If Ignorar_Foco Then Exit Sub

        If Procura_Codigo > 0 Then
            If Nome.IsEnabled Then
                Nome.Focus()
            Else
                B_Novo.Focus()
            End If
        Else
            If Codigo.IsEnabled Then
                Codigo.Focus()
            ElseIf Nome.IsEnabled Then
                Nome.Focus()
            Else
                B_Novo.Focus()
            End If
        End If
    End Sub

    Public Sub Proximo_Codigo()

        ' A code typed by the user is never overwritten; generation happens only on an empty
        ' field.
        If Not Codigo.Text = "" Then Exit Sub
        ' The controller computes and fills in the next code, and the user then continues at Nome.
        Controlador.Proximo_Codigo(9999, "Codigo", , , "Ordem_Filial")
        Nome.Focus()

    End Sub

    Private Sub Animar_Fixo(ByVal Desce_Fixo As Boolean)

        Dim Sb As Storyboard = Nothing

        If Desce_Fixo Then
            ' Storyboards are looked up by name in the screen's resources; when one is not found,
            ' nothing is animated.
            Sb = TryFindResource("Desce_Fixo")
        Else
            Sb = TryFindResource("Sobe_Fixo")
        End If

        If Sb Is Nothing Then Exit Sub

        Sb.Begin()

    End Sub

#End Region

#Region "Tela"

    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        ' Every entry is tagged with this screen, the current record's name and the current
        ' branch, so the record must be set before calling.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.MODULO_GERAL, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.NENHUM, Descricao,
                                           0, 0, Controlador.Linha.Nome,
                                           S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub
#End Region
#End Region

End Class
