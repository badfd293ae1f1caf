' Runs a consignment report screen for either entry or exit movements, using two user controls
' taken from a slider and a Classe_Consignacoes_Relatorios controller set as the DataContext.
' Printing shows a waiting overlay and asks the controller to search. A validation exception is
' mapped by its field name to an error on the matching field, and focus returns there after the
' dialog. On success the overlay stays up until the controller raises Pesquisa_Concluida, whose
' handler hides it and opens the reports. Loaded seeds the branch once, and Ctrl+P and Escape
' mirror the print and close actions.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classe_Dados.Util.Validacao
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados.Util
Imports JaltaRioControls

Public Class Tela_Rel_Consignacao
    Inherits JaltaRioTela_Acoplavel

#Region "Declarações"
    ''' <summary>
    ''' Filled in the constructor from Slider_Relatorio and exposed read-only, so the error handlers
    ''' can reach their fields.
    ''' </summary>
    Private _UC_Rel_Consignacao_de_Saida_Geral As ConsignacaoSaidaGeralView
    Private _UC_Rel_Consignacao_de_Saida_Filtros As UC_Rel_Consignacao_de_Saida_Filtros
    ''' <summary>
    ''' A single waiting overlay reused by every print; it is shown in the print handler and hidden
    ''' either in a catch branch or in Pesquisa_Concluida.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Only Entrada_Normal is treated as entry; any other value gets the exit title and the exit
    ''' screen id in the log.
    ''' </summary>
    Private _Tipo_Entrada_Saida As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento

    ''' <summary>
    ''' WithEvents is what lets Controlador_Pesquisa_Concluida be wired with Handles.
    ''' </summary>
    Public WithEvents Controlador As Classe_Consignacoes_Relatorios

    Public ReadOnly Property UC_Rel_Consignacao_de_Saida_Geral As ConsignacaoSaidaGeralView
        Get
            Return _UC_Rel_Consignacao_de_Saida_Geral
        End Get
    End Property

    Public ReadOnly Property UC_Rel_Consignacao_de_Saida_Filtros As UC_Rel_Consignacao_de_Saida_Filtros
        Get
            Return _UC_Rel_Consignacao_de_Saida_Filtros
        End Get
    End Property
#End Region


#Region "Construtores"
    Public Sub New(ByVal Tipo_Entrada_Saida As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento)

        InitializeComponent()

        ' Inicializa o Usercontrol
        _UC_Rel_Consignacao_de_Saida_Geral = Slider_Relatorio.Retorna_UserControl(Of ConsignacaoSaidaGeralView)()
        ' Must follow InitializeComponent, because Slider_Relatorio is only built there; each
        ' child gets a reference back to this screen.
        _UC_Rel_Consignacao_de_Saida_Geral.Tela_Pai = Me
        _UC_Rel_Consignacao_de_Saida_Filtros = Slider_Relatorio.Retorna_UserControl(Of UC_Rel_Consignacao_de_Saida_Filtros)()
        _UC_Rel_Consignacao_de_Saida_Filtros.Tela_Pai = Me

        Me._Tipo_Entrada_Saida = Tipo_Entrada_Saida

        ' The same entry test reappears when the log entry's screen id is chosen, so both must
        ' change together.
        If Me._Tipo_Entrada_Saida = Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada_Normal Then
            Titulo.Text = "Relatório de Consignação da Entrada"
        Else
            Titulo.Text = "Relatório de Consignação da Saída"
        End If

        ' The controller gets the same mode, and becoming the DataContext lets the XAML bindings
        ' resolve against it.
        Controlador = New Classe_Consignacoes_Relatorios(Me._Tipo_Entrada_Saida)

        DataContext = Controlador

    End Sub
#End Region

#Region "Acoes Botoes"
    Private Sub btnImprimir_Click() Handles BtnImprimir.Click

        ' Clears messages left by an earlier attempt, so only the field from this run shows an
        ' error.
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' Default focus targets: if the exception names no known field, focus returns to the print
        ' button within the general control.
        Dim _Focus_Apos_Msg_de_Erro As Control = BtnImprimir
        Dim _Ira_Focar_Apos_Msg_de_erro_Tambem As UserControl = UC_Rel_Consignacao_de_Saida_Geral
        Dim Log As String

        Try
            ' Shown before the search; every catch path below hides it before showing its dialog.
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

            Controlador.Pesquisar_Consignacoes()

            ' The log text uses the display name of the layout currently chosen in the controller.
            Log = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Layout)
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Telas, If(Me._Tipo_Entrada_Saida = Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada_Normal, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Rel_Consign_Entrada, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Rel_Consign_Saida), S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir_Relatorio, Log)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Matching is by the exact field-name string carried by the exception, so these
            ' literals must match what the controller throws; an unknown name keeps the default
            ' focus targets.
            Select Case ex.Nome_Campo
                Case "Filial"
                    UC_Rel_Consignacao_de_Saida_Geral.Busca_Filial.Mensagem_Erro = ex.Message
                    _Focus_Apos_Msg_de_Erro = UC_Rel_Consignacao_de_Saida_Geral.Busca_Filial
                    _Ira_Focar_Apos_Msg_de_erro_Tambem = UC_Rel_Consignacao_de_Saida_Geral

                Case "Data Inicial"
                    UC_Rel_Consignacao_de_Saida_Geral.DatePicker_Data_Inicial.Mensagem_Erro = ex.Message
                    _Focus_Apos_Msg_de_Erro = UC_Rel_Consignacao_de_Saida_Geral.DatePicker_Data_Inicial
                    _Ira_Focar_Apos_Msg_de_erro_Tambem = UC_Rel_Consignacao_de_Saida_Geral

                Case "Data Final"
                    UC_Rel_Consignacao_de_Saida_Geral.DatePicker_Data_Final.Mensagem_Erro = ex.Message
                    _Focus_Apos_Msg_de_Erro = UC_Rel_Consignacao_de_Saida_Geral.DatePicker_Data_Final
                    _Ira_Focar_Apos_Msg_de_erro_Tambem = UC_Rel_Consignacao_de_Saida_Geral
            End Select

            ' The dialog opens only after the overlay has hidden, and the lambdas capture the
            ' locals set above, so focus goes to the flagged field once the dialog is closed.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.G, , , Sub()
                                                                                                                                                           Slider_Relatorio.Seleciona_UserControl(_Ira_Focar_Apos_Msg_de_erro_Tambem, _Focus_Apos_Msg_de_Erro)
                                                                                                                                                       End Sub)
                                                             End Sub)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Corporate
            ' The Proximo Acerto date errors reuse the same two date pickers as the ordinary date
            ' range errors.
            Select Case ex.Nome_Campo
                Case "Layout"

                    UC_Rel_Consignacao_de_Saida_Geral.Combo_Layout_Entrada.Mensagem_Erro = ex.Message

                    _Focus_Apos_Msg_de_Erro = UC_Rel_Consignacao_de_Saida_Geral.Combo_Layout_Entrada
                    _Ira_Focar_Apos_Msg_de_erro_Tambem = UC_Rel_Consignacao_de_Saida_Geral

                Case "Proximo Acerto Data Inicial"

                    UC_Rel_Consignacao_de_Saida_Geral.DatePicker_Data_Inicial.Mensagem_Erro = ex.Message

                    _Focus_Apos_Msg_de_Erro = UC_Rel_Consignacao_de_Saida_Geral.DatePicker_Data_Inicial
                    _Ira_Focar_Apos_Msg_de_erro_Tambem = UC_Rel_Consignacao_de_Saida_Geral

                Case "Proximo Acerto Data Final"
                    UC_Rel_Consignacao_de_Saida_Geral.DatePicker_Data_Final.Mensagem_Erro = ex.Message

                    _Focus_Apos_Msg_de_Erro = UC_Rel_Consignacao_de_Saida_Geral.DatePicker_Data_Final
                    _Ira_Focar_Apos_Msg_de_erro_Tambem = UC_Rel_Consignacao_de_Saida_Geral
            End Select

            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.G, , , Sub()
                                                                                                                                                           Slider_Relatorio.Seleciona_UserControl(_Ira_Focar_Apos_Msg_de_erro_Tambem, _Focus_Apos_Msg_de_Erro)
                                                                                                                                                       End Sub)
                                                             End Sub)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Neither of these cases flags a field; both only show the message, and focus goes
            ' back to the default print button.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.G, , , Sub()
                                                                                                                                                                   Slider_Relatorio.Seleciona_UserControl(_Ira_Focar_Apos_Msg_de_erro_Tambem, _Focus_Apos_Msg_de_Erro)
                                                                                                                                                               End Sub)
                                                                     End Sub)

                Case "Tipo Produto"

                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.G, , , Sub()
                                                                                                                                                                   Slider_Relatorio.Seleciona_UserControl(_Ira_Focar_Apos_Msg_de_erro_Tambem, _Focus_Apos_Msg_de_Erro)
                                                                                                                                                               End Sub)
                                                                     End Sub)

            End Select

        Catch ex As Exception
            ' Any other failure gets an "Erro" title instead of "Atenção" and uses the default
            ' focus targets.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.G, , , Sub()
                                                                                                                                                         Slider_Relatorio.Seleciona_UserControl(_Ira_Focar_Apos_Msg_de_erro_Tambem, _Focus_Apos_Msg_de_Erro)
                                                                                                                                                     End Sub)
                                                             End Sub)

        End Try
    End Sub
#End Region

#Region "Teclas de Atalho"
    Private Sub Tela_Rel_Consignacao_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and set back to unhandled for keys this screen does
        ' not use, so those keep routing.
        e.Handled = True     ' Muitos não são usando agora, mas podem ser futuramente

        Dim CtrlKey As Boolean
        ' Masking the modifiers means Ctrl+Shift+P still counts as Ctrl+P.
        CtrlKey = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If CtrlKey Then
                    ' The shortcut obeys the button's enabled state and calls the click handler
                    ' directly, so both paths behave the same.
                    If BtnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen through the control buttons, the same way their close
                ' action does.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub
#End Region

#Region "Preview Mouse Double Click"
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Marking the tunnelling double-click as handled keeps it from reaching the control
        ' buttons below.
        e.Handled = True

    End Sub
#End Region

#Region "Loaded"
    Private Sub ela_Rel_Consignacao_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value between calls; WPF can raise Loaded more than once (for
        ' example when the element is re-added to the tree), and this flag limits setup to the
        ' first time.
        Static Ja_Inicializado As Boolean = False

        If Not Ja_Inicializado Then
            Ja_Inicializado = True

            ' Preselects the current branch by setting its Ordem as the branch filter's saved
            ' value.
            Controlador.Detalhe_Filiais.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem

            ' Moves keyboard focus to the next focusable element inside the screen.
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If
    End Sub
#End Region

#Region "Controlador"
    ''' <summary>
    ''' The controller passes Nothing on success and the exception on failure; in both cases the
    ''' overlay shown by the print handler is hidden here.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(ByVal Ex As Exception) Handles Controlador.Pesquisa_Concluida

        If Ex IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                 ' BtnImprimir is passed so that focus returns to the
                                                                 ' print button after the error dialog.
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Ex.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.G, , BtnImprimir)
                                                             End Sub)
        Else
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                 ' Runs after the overlay hides: focus moves first,
                                                                 ' then the reports open. Failures while opening are
                                                                 ' caught here because this lambda runs outside the
                                                                 ' print handler's Try block.
                                                                 Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                 Try
                                                                     Controlador.Abrir_Relatorios()
                                                                 Catch ex2 As Exception
                                                                     Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex2.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.G, , BtnImprimir)
                                                                 End Try
                                                             End Sub)
        End If

    End Sub
#End Region

End Class
