' Code-behind for a wizard screen that creates a branch (filial), either from scratch or by
' copying an existing branch's setup. Fields bind to a lazily created
' Classe_Assistente_Nova_Filial, which looks up codes, runs the operation and raises
' Concluiu_Operacao when it finishes. A DirtyChecker watching Tela_Raiz enables the proceed button
' only while there are unsaved edits. It also guards clearing and closing behind a confirmation.
' The proceed button shows a spinner and starts the operation; the completion handler hides the
' spinner, maps validation exceptions to field messages, shows a dialog and logs successful runs.
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Classes.Classe_Filial
Imports JaltaRio_Funcoes.Ex_MensagensPadrao
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Excecao
Imports S9_Ambiente
Imports S9_Classes.Utilitarios_Tela
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados.Util
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados.Sub_Classes

Public Class Tela_Assistente_Nova_Filial
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    ''' <summary>
    ''' Screen identifier passed to the help system when F1 is pressed.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Assistente_Nova_Filial

    ''' <summary>
    ''' Spinner shown while the operation runs; created on each proceed click and released once
    ''' hiding has been requested.
    ''' </summary>
    Private _Espera_Circular_Assistente_Filial As Espera_Circular

    ''' <summary>
    ''' Tracks edits under Tela_Raiz; its DirtyChanged event drives whether B_Prosseguir is enabled.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    Private WithEvents _Controlador As Classe_Assistente_Nova_Filial
    ''' <summary>
    ''' Created on first access so the constructor, handlers and bindings all share one controller
    ''' instance.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Assistente_Nova_Filial
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Assistente_Nova_Filial
            Return _Controlador
        End Get
    End Property

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()


        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.DataContext = Controlador
        ' The checker is built after DataContext is set and pointed at the screen root, so it
        ' covers every bound field on the screen.
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Tela_Raiz
    End Sub


#Region "CONTROLDE DE TELA"
#Region "Topo/Combos Tela"

#Region "Cabecalho"

    ''' <summary>
    ''' The Static local keeps one popup per screen instance; a new popup is built only when none
    ''' exists or the last one is hiding, so repeated clicks while it is visible do nothing.
    ''' </summary>
    Private Sub B_Ajuda_Nova_Filial_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Nova_Filial.MouseUp
        Static C_Ajuda_Nova_Filial As UC_Ajuda_Nova_Filial
        If C_Ajuda_Nova_Filial Is Nothing OrElse C_Ajuda_Nova_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Ocultando Then
            C_Ajuda_Nova_Filial = New UC_Ajuda_Nova_Filial
            C_Ajuda_Nova_Filial.Mostrar(Me, B_Ajuda_Nova_Filial)
        End If
    End Sub

#End Region

#End Region
#End Region

#Region "Corpo Tela"


#Region "Codigo Filial"

    ''' <summary>
    ''' Only acts when the code box is empty, so a code the user has typed is never overwritten;
    ''' focus then moves to the name.
    ''' </summary>
    Private Sub Codigo_Filial_Clicou_Proximo_Codigo() Handles Codigo_Filial.Clicou_Proximo_Codigo
        If Codigo_Filial.Text <> "" Then Return
        Controlador.Proximo_Codigo(9999, "Codigo", True, , "Ordem_Filial")
        Nome_Filial.Focus()
    End Sub

#End Region

#Region "Filais Copiar Codigo Busca"

    Private Sub Filial_Copiar_Codigo_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Filial_Copiar_Codigo_Busca.Clicou_Lupa
        Dim TamanhoPadrao As Thickness
        ' Opens the branch search dialog with the box's current text as the starting filter and
        ' "Nome" as the column. The box itself is passed as the target control. TamanhoPadrao is a
        ' default Thickness.
        Controlador.Detalhe_Filial_Copiar.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.B_Prosseguir, Nothing, Me.Filial_Copiar_Codigo_Busca.Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, TamanhoPadrao, Me.Filial_Copiar_Codigo_Busca)
    End Sub

#End Region

#Region "Filial Origem Codigo Busca"

    ''' <summary>
    ''' Same search as the copy field, but bound to Detalhe_Filial_Origem.
    ''' </summary>
    Private Sub Filial_Origem_Codigo_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Filial_Origem_Codigo_Busca.Clicou_Lupa
        Dim TamanhoPadrao As Thickness

        Controlador.Detalhe_Filial_Origem.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.B_Prosseguir, , Me.Filial_Origem_Codigo_Busca.Text, , , , "Nome", , , TamanhoPadrao, Me.Filial_Origem_Codigo_Busca)
    End Sub

#End Region

#End Region

#Region "Botoes Padrao"
    Private Sub B_Prosseguir_Click() Handles B_Prosseguir.Click

        ' Local
        _Espera_Circular_Assistente_Filial = New Espera_Circular
        ' The spinner is shown before the controller starts, and stays up until Concluiu_Operacao
        ' hides it.
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Assistente_Filial, Tela_Raiz, Tela_Em_Si)

        ' Entre Camadas 
        Controlador.Iniciar_Operacao_Assistente_Filial()
    End Sub

    ''' <summary>
    ''' Runs when the controller reports the end of the operation, with Excecao set to Nothing on
    ''' success.
    ''' </summary>
    Private Sub _Controlador_Concluiu_Operacao(Excecao As System.Exception) Handles _Controlador.Concluiu_Operacao

        ' All feedback runs in the callback passed to Ocultar_Tela, which is invoked once hiding
        ' the spinner completes.
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Assistente_Filial, , , , Sub()
                                                                                    Dim Detalhe As String = "Processo concluído."
                                                                                    Dim Validacao_Campo_Obrigatorio_Branco As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
                                                                                    Dim Validacao_Campo_Incorreto As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
                                                                                    ' B_Limpar_Dados receives focus after the dialog
                                                                                    ' unless a failing field is matched below.
                                                                                    Dim Focar_Campo As Control = Me.B_Limpar_Dados

                                                                                    If Not Excecao Is Nothing Then
                                                                                        Detalhe = Excecao.Message
                                                                                        ' Matching is on the exact runtime type, so a
                                                                                        ' subclass of either validation exception falls
                                                                                        ' through and only its message is shown.
                                                                                        Select Case Excecao.GetType
                                                                                            Case GetType(S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)
                                                                                                Validacao_Campo_Obrigatorio_Branco = Excecao

                                                                                                ' Nome_Campo is compared with literal captions. A
                                                                                                ' name not listed here gets no field message and
                                                                                                ' keeps the default focus target.
                                                                                                Select Case Validacao_Campo_Obrigatorio_Branco.Nome_Campo
                                                                                                    Case "Nome"
                                                                                                        Nome_Filial.Mensagem_Erro = Validacao_Campo_Obrigatorio_Branco.Message
                                                                                                        Focar_Campo = Nome_Filial
                                                                                                    Case "Código"
                                                                                                        Codigo_Filial.Mensagem_Erro = Validacao_Campo_Obrigatorio_Branco.Message
                                                                                                        Focar_Campo = Codigo_Filial
                                                                                                    Case "Filial de Origem"
                                                                                                        Filial_Origem_Codigo_Busca.Mensagem_Erro = Validacao_Campo_Obrigatorio_Branco.Message
                                                                                                        Focar_Campo = Filial_Origem_Codigo_Busca
                                                                                                    Case "Filial Destino"
                                                                                                        Filial_Copiar_Codigo_Busca.Mensagem_Erro = Validacao_Campo_Obrigatorio_Branco.Message
                                                                                                        Focar_Campo = Filial_Copiar_Codigo_Busca
                                                                                                End Select
                                                                                            Case GetType(S9_Excecao.Excecoes.Validacao.Campo_Incorreto)
                                                                                                Validacao_Campo_Incorreto = Excecao

                                                                                                Select Case Validacao_Campo_Incorreto.Nome_Campo
                                                                                                    ' A duplicate code marks both code and name with a
                                                                                                    ' warning rather than an error; typing in either box
                                                                                                    ' clears it again.
                                                                                                    Case "Codigo Exist."
                                                                                                        Codigo_Filial.Mensagem_Atencao = Validacao_Campo_Incorreto.Message
                                                                                                        Nome_Filial.Mensagem_Atencao = Validacao_Campo_Incorreto.Message
                                                                                                        Focar_Campo = Codigo_Filial
                                                                                                End Select
                                                                                        End Select
                                                                                    Else
                                                                                        ' On success, dirty tracking restarts from the
                                                                                        ' values just saved.
                                                                                        _DChecker.Start()
                                                                                    End If
                                                                                    ' The dialog always appears: it shows "Processo
                                                                                    ' concluído." on success or the exception message on
                                                                                    ' failure, then focuses Focar_Campo.
                                                                                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Detalhe, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Retangular_Centro_Pequeno, Nothing, Focar_Campo)

                                                                                    ' Success is detected by the message text being
                                                                                    ' unchanged from the default.
                                                                                    If Detalhe = "Processo concluído." Then
                                                                                        Dim Registro As String
                                                                                        ' The log verb depends on the wizard type: Padrao
                                                                                        ' writes "Gravou", e.g. "Gravou o registro 12" for
                                                                                        ' code 12, and any other type writes "Alterou".
                                                                                        If Controlador.Tipo_Assistente_Nova_Filial = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Assistente_Nova_Filial.Padrao) Then
                                                                                            Registro = "Gravou o registro " & Codigo_Filial.Text
                                                                                        Else
                                                                                            Registro = "Alterou o registro " & Codigo_Filial.Text
                                                                                        End If

                                                                                        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Sistemas, S9_Classe_Dados.Util.Log.[Enum].Telas.Nova_Filial, , Registro)

                                                                                    End If
                                                                                End Sub)

        ' The callback does not read this field, so clearing it here leaves the pending hide
        ' unaffected.
        _Espera_Circular_Assistente_Filial = Nothing
    End Sub

    Private Sub Codigo_Filial_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Codigo_Filial.LostFocus

        ' Pushes the typed text to the bound source now, so the controller holds the value before
        ' Acha1 looks it up.
        Codigo_Filial.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        Dim Codigo As Integer
        ' Empty, non-numeric and zero codes skip the lookup, e.g. "007" parses to 7 and is looked
        ' up, while "0" is ignored.
        If Codigo_Filial.Text <> "" AndAlso Integer.TryParse(Codigo_Filial.Text, Codigo) AndAlso Codigo <> 0 Then
            ' Tracking is paused around Acha1, so values it loads into the bound fields are not
            ' counted as user edits.
            _DChecker.Pausado = True
            Controlador.Acha1(Codigo)
            _DChecker.Pausado = False

            Nome_Filial.Focus()
        End If

    End Sub

    Private Sub Codigo_Filial_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Codigo_Filial.PreviewTextInput
        ' A character is rejected when Verifica_Tecla_Integer returns an empty string; only the
        ' first character of the composition text is checked.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns early if the user declines to discard unsaved edits.
    ''' </summary>
    Private Sub B_Limpar_Dados_Click() Handles B_Limpar_Dados.Click
        'Pergunta se quer sair
        If Not (_DChecker.Confirma_Cancelar_Alteracoes(B_Prosseguir)) Then Return
        ' Pausing keeps the clearing below from counting as an edit. The Start call at the end
        ' resumes tracking from the emptied state.
        _DChecker.Pausado = True

        'Limpar dados
        Funcoes.Limpa_Mensagens_Erro(Me)
        Controlador.Limpar_Dados()

        Tipos_Configuracao.Focus()

        _DChecker.Start()
    End Sub

#End Region

#Region "TELA REFERENTE BOTOES PADRAO"

    Private Sub Tela_Assistente_Nova_Filial_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' With Ctrl held, Ctrl+P fills the next code only while the code box is enabled and the
        ' wizard is in Padrao mode. Any key pressed with Ctrl under those conditions returns
        ' without marking the event handled. When the condition is false, the key goes on to the
        ' function-key checks below.
        If JaltaRio_Funcoes.Teclado.IsKeyDown(Keyboard.PrimaryDevice, JaltaRio_Funcoes.Teclado.Teclas_Sistema.CTRLTECLA) AndAlso (Codigo_Filial.IsEnabled And Controlador.Tipo_Assistente_Nova_Filial = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Assistente_Nova_Filial.Padrao)) Then
            Select Case e.Key
                Case Key.P
                    Codigo_Filial_Clicou_Proximo_Codigo()
            End Select
            Return
        End If

        ' The key is marked handled up front. Each recognised key returns with it handled, and any
        ' other key resets it to unhandled below.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
                Return
            Case Key.F2
                ' F2 moves focus to the button first, so a pending edit in the focused field is
                ' committed before the operation starts.
                If B_Prosseguir.IsEnabled Then
                    B_Prosseguir.Focus()
                    B_Prosseguir_Click()
                End If
                Return
            Case Key.F5
                If B_Limpar_Dados.IsEnabled Then B_Limpar_Dados_Click()
                Return
            Case Key.Escape
                If Me.Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
                Return
        End Select
        e.Handled = False
    End Sub

    Private Sub Tela_Assistente_Nova_Filial_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag limits this setup to the first Loaded event of this instance, since
        ' Loaded can fire again when the screen is re-attached.
        Static Tela_Carregada As Boolean
        If Tela_Carregada Then Return
        Tela_Carregada = True
        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

        ' Tracking starts before the origin defaults to "1", so that default is recorded by the
        ' checker.
        _DChecker.Start()
        Filial_Origem_Codigo_Busca.Text = "1"
        ' Pushes the default origin code to the bound source, since setting Text in code does not
        ' go through the user-edit path.
        Filial_Origem_Codigo_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        ' The button is enabled by hand at load; afterwards DirtyChanged sets it from the dirty
        ' flag.
        B_Prosseguir.IsEnabled = True

        If Ambiente.Clientes.Oticas_Telbelor_S Then
            ' For this client the code box limits input to four characters.
            Codigo_Filial.MaxLength = 4
        End If
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' B_Prosseguir is enabled while unsaved edits exist and disabled once the state is clean
        ' again.
        Me.B_Prosseguir.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Editing either the code or the name clears the duplicate-code warning on both boxes.
    ''' </summary>
    Private Sub Nova_Filial_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Codigo_Filial.TextChanged, Nome_Filial.TextChanged
        Me.Codigo_Filial.Mensagem_Atencao = ""
        Me.Nome_Filial.Mensagem_Atencao = ""
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when the user declines to discard unsaved edits.
        e.Cancelar = Not (_DChecker.Confirma_Cancelar_Alteracoes(Me.B_Prosseguir))
    End Sub
    Private Sub Botoes_Controle_Tela_Antes_Maximizar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Maximizar
        ' Maximising is always cancelled for this screen.
        e.Cancelar = True
    End Sub
#End Region

#Region "COMBOS TIPOs CONFIGURACAO"
    Private Sub Tipos_Configuracao_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tipos_Configuracao.SelectionChanged
        ' At index 0 the copy-source detail is reset: saved value, shown text and key. Any other
        ' index blanks the branch name on Linha instead.
        If Me.Tipos_Configuracao.SelectedIndex = 0 Then
            Controlador.Detalhe_Filial_Copiar.Valor_Salvar = 0
            Controlador.Detalhe_Filial_Copiar.Valor_Detalhe = ""
            Controlador.Detalhe_Filial_Copiar.Valor_Chave = 0
        Else
            Controlador.Linha.Nome = ""
        End If
    End Sub
#End Region

#Region "JANELA AJUDA OPCAO NOVA FILIAL"
    Private Sub B_Ajuda_Opcao_Nova_Filial_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Opcao_Nova_Filial.MouseUp
        ' Same single-popup rule as the header help button, for the new-branch option.
        Static C_Ajuda_Opcao_Nova_Filial As UC_Ajuda_Opcao_Nova_Filial
        If C_Ajuda_Opcao_Nova_Filial Is Nothing OrElse C_Ajuda_Opcao_Nova_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Ocultando Then
            C_Ajuda_Opcao_Nova_Filial = New UC_Ajuda_Opcao_Nova_Filial
            C_Ajuda_Opcao_Nova_Filial.Mostrar(Me, B_Ajuda_Opcao_Nova_Filial)
        End If
    End Sub
#End Region


#Region "JANELA AJUDA OPCAO COPIAR FILIAL"
    Private Sub B_Ajuda_Opcao_Copiar_Filial_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Opcao_Copiar_Filial.MouseUp
        ' Same single-popup rule, for the copy-branch option.
        Static C_Ajuda_Opcao_Copiar_Filial As UC_Ajuda_Opcao_Copiar_Filial
        If C_Ajuda_Opcao_Copiar_Filial Is Nothing OrElse C_Ajuda_Opcao_Copiar_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Ocultando Then
            C_Ajuda_Opcao_Copiar_Filial = New UC_Ajuda_Opcao_Copiar_Filial
            C_Ajuda_Opcao_Copiar_Filial.Mostrar(Me, B_Ajuda_Opcao_Copiar_Filial)
        End If
    End Sub
#End Region



End Class
