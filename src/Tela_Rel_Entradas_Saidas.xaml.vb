' Implements a report window for stock entry or exit movements. The constructor takes the movement
' type, builds a Classe_Entradas_Saidas_Relatorio controller for it and binds the window to that
' controller. The print button, or Ctrl+P, shows a circular wait screen, asks the controller to
' search and writes a print log entry. Validation exceptions from the search are mapped by field
' name to the control that caused them, and a dialog is shown once the wait screen hides. When the
' controller raises Pesquisa_Concluida, the wait screen is hidden and, unless the event carries an
' exception, the reports are opened.
Imports System.ComponentModel
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados

Public Class Tela_Rel_Entradas_Saidas
#Region "INSTANCIA"

#Region "Controlador"
    ''' <summary>
    ''' Auto-implemented property; the constructor writes its backing field _Tipo_Movimento
    ''' directly, and btnImprimir_Click reads that field to pick which log screen to record.
    ''' </summary>
    Public Property Tipo_Movimento As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento

    ''' <summary>
    ''' Declared WithEvents so that Controlador_Pesquisa_Concluida can attach through its Handles
    ''' clause; replacing this instance moves the subscription to the new object.
    ''' </summary>
    Public WithEvents Controlador As Classe_Entradas_Saidas_Relatorio
    Private WithEvents _Busca_Basico_Caixas As Tela_Busca_Basicos(Of Caixas, Caixas)

#End Region

#Region "User Controls"

    ''' <summary>
    ''' These instances only live until the constructor swaps them for the slider's own controls, so
    ''' code must not rely on them before New finishes.
    ''' </summary>
    Private _UC_Movimentos_Saida_Entrada_Avancado As New UC_Rel_Entradas_Saidas_Avancado
    Private _UC_Movimentos_Saida_Entrada_Rel As New UC_Rel_Entradas_Saidas_Geral

#End Region

#Region "Dialogo de Espera"

    Private Tempo As New Decimal(1000)

    ''' <summary>
    ''' This single wait screen is shared between btnImprimir_Click, which shows it, and each path
    ''' that hides it: the catch blocks and the Pesquisa_Concluida handler.
    ''' </summary>
    Dim Tela_Espera As New S9_Funcoes.Espera_Circular

#End Region

#End Region

    ' Ao inicializar uma tela de relatório é necessário passar o enumerador que referencia seu nome
    ' exemplo new Relatorio(Enumerador.Relatorio.Combinado) - fazendo isso o relatório já será vinculado á seu objeto

    Sub New(Tipo_Movimento As Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

#Region "Inicia Componentes Classe"
        _Tipo_Movimento = Tipo_Movimento

        ' The controller is built with the movement type, so one window class serves both the
        ' entries report and the exits report.
        Controlador = New Classe_Entradas_Saidas_Relatorio(Me._Tipo_Movimento)
        ' Binding the controller as DataContext lets the XAML filter fields write straight into
        ' it, which is where Pesquisar_Movimento_Entrada_Saida reads and validates them.
        DataContext = Me.Controlador
#End Region

        ' The field initializers' instances are replaced by the ones the slider actually hosts, so
        ' the error messages set in btnImprimir_Click appear on the fields the user sees.
        _UC_Movimentos_Saida_Entrada_Rel = Slider_Menu.Retorna_UserControl(Of UC_Rel_Entradas_Saidas_Geral)()
        _UC_Movimentos_Saida_Entrada_Avancado = Slider_Menu.Retorna_UserControl(Of UC_Rel_Entradas_Saidas_Avancado)()

    End Sub

#Region "Botões"

    ''' <summary>
    ''' Parameterless so the Ctrl+P shortcut in the KeyDown handler can call it directly. On success
    ''' the wait screen is left visible here and is hidden later by Controlador_Pesquisa_Concluida.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Chama o controlador para gerar os dados

        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

        ' Defaults used when an exception names no known field, or for a plain Exception: the
        ' dialog points at the print button and the slider stays on the Geral tab.
        Dim objeto_com_erro As Object = btnImprimir
        Dim usercontrol_foco As JaltaRioSliderItem = Geral

        Try

            ' Aplica os filtros e gera os dados
            Controlador.Pesquisar_Movimento_Entrada_Saida()

            ' Compares the enum with its zero value; zero is logged against the entries screen and
            ' any other value against the exits screen, each with that direction's report type in
            ' the description.
            If _Tipo_Movimento = 0 Then

                Dim Log_Descricao = "Imprimiu relatório - " & Controlador.Tipo_Relatorio_Entrada

                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimento,
                             S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Relatorio_Entradas,
                             S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Impressao,
                             Log_Descricao)

            Else

                Dim Log_Descricao = "Imprimiu relatório - " & Controlador.Tipo_Relatorio_Saida

                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimento,
                             S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Relatorio_Saidas,
                             S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Impressao,
                             Log_Descricao)

            End If


        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco


            ' Field names are matched as exact strings thrown by the controller; a name not listed
            ' here keeps the defaults, so the message still shows but no field is marked.
            Select Case ex.Nome_Campo
                Case "Filial"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.Text_Filial
                    _UC_Movimentos_Saida_Entrada_Rel.Text_Filial.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.Dtp_Inicio
                    _UC_Movimentos_Saida_Entrada_Rel.Dtp_Inicio.Mensagem_Erro = ex.Message
                Case "Data Final"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.Dtp_Fim
                    _UC_Movimentos_Saida_Entrada_Rel.Dtp_Fim.Mensagem_Erro = ex.Message
            End Select


            ' The dialog opens only in the callback, after the wait screen has finished hiding.
            ' The lambdas capture objeto_com_erro and usercontrol_foco as the Select left them, so
            ' closing the dialog switches the slider to that tab and focuses that control.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, CompleteCallBack:=Sub()

                                                                             S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                                                                   Tela_Em_Si,
                                                                                                   "Atenção",
                                                                                                   ex.Message,
                                                                                                   Nothing,
                                                                                                   Nothing,
                                                                                                   False,
                                                                                                   "",
                                                                                                   S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                                                                                   Nothing,
                                                                                                   objeto_com_erro,
                                                                                                   Sub()
                                                                                                       Slider_Menu.Seleciona_UserControl(usercontrol_foco.UserControl, objeto_com_erro)
                                                                                                   End Sub)
                                                                         End Sub)


            Exit Sub

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' This handler recognises only these two names; "Filial Acesso" marks the same branch
            ' field as the blank "Filial" case above.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.Dtp_Inicio
                    _UC_Movimentos_Saida_Entrada_Rel.Dtp_Inicio.Mensagem_Erro = ex.Message
                Case "Filial Acesso"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.Text_Filial
                    _UC_Movimentos_Saida_Entrada_Rel.Text_Filial.Mensagem_Erro = ex.Message
            End Select

            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, CompleteCallBack:=Sub()

                                                                             S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                                                                   Tela_Em_Si,
                                                                                                   "Atenção",
                                                                                                   ex.Message,
                                                                                                   Nothing,
                                                                                                   Nothing,
                                                                                                   False,
                                                                                                   "",
                                                                                                   S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                                                                                   Nothing,
                                                                                                   objeto_com_erro,
                                                                                                   Sub()
                                                                                                       Slider_Menu.Seleciona_UserControl(usercontrol_foco.UserControl, objeto_com_erro)
                                                                                                   End Sub)
                                                                         End Sub)

            Exit Sub

        Catch ex As Excecoes.Validacao.Campo_Corporate

            Select Case ex.Nome_Campo
                Case "Novo Código"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.cbo_Trocar
                    _UC_Movimentos_Saida_Entrada_Rel.cbo_Trocar.Mensagem_Erro = ex.Message
                ' Three different field names all point to the exit report type combo, so a
                ' message about the summary options appears on that one box.
                Case "Tipo_Relatorio"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.Cbo_Tipo_Relatorio_Saida
                    _UC_Movimentos_Saida_Entrada_Rel.Cbo_Tipo_Relatorio_Saida.Mensagem_Erro = ex.Message
                Case "Resumido"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.Cbo_Tipo_Relatorio_Saida
                    _UC_Movimentos_Saida_Entrada_Rel.Cbo_Tipo_Relatorio_Saida.Mensagem_Erro = ex.Message
                Case "Resumido Pre Venda"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Rel.Cbo_Tipo_Relatorio_Saida
                    _UC_Movimentos_Saida_Entrada_Rel.Cbo_Tipo_Relatorio_Saida.Mensagem_Erro = ex.Message
                Case "Caixa"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Avancado.Text_Caixa
                    _UC_Movimentos_Saida_Entrada_Avancado.Text_Caixa.Mensagem_Erro = ex.Message
                    ' Caixa and Nome Cliente sit on the Avancado tab, so the focus target switches
                    ' there; every other case stays on Geral.
                    usercontrol_foco = Avancado
                Case "Nome Cliente"
                    objeto_com_erro = _UC_Movimentos_Saida_Entrada_Avancado.Text_Texto
                    _UC_Movimentos_Saida_Entrada_Avancado.Text_Texto.Mensagem_Erro = ex.Message
                    usercontrol_foco = Avancado
            End Select

            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, CompleteCallBack:=Sub()
                                                                             S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                                                                   Tela_Em_Si,
                                                                                                   "Atenção",
                                                                                                   ex.Message,
                                                                                                   Nothing,
                                                                                                   Nothing,
                                                                                                   False,
                                                                                                   "",
                                                                                                   S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                                                                                   Nothing,
                                                                                                   objeto_com_erro,
                                                                                                   Sub()
                                                                                                       Slider_Menu.Seleciona_UserControl(usercontrol_foco.UserControl, objeto_com_erro)
                                                                                                   End Sub)
                                                                         End Sub)

            Exit Sub

        Catch ex As Exception
            ' Unexpected errors use the title "Erro" instead of "Atenção" and, with no field
            ' matched, return focus to the print button on the Geral tab.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, CompleteCallBack:=Sub()
                                                                             S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                                                      Tela_Em_Si,
                                                                                      "Erro",
                                                                                      ex.Message,
                                                                                      Nothing,
                                                                                      Nothing,
                                                                                      False,
                                                                                      "",
                                                                                      S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                                                                      Nothing,
                                                                                      objeto_com_erro,
                                                                                      Sub()
                                                                                          Slider_Menu.Seleciona_UserControl(usercontrol_foco.UserControl, objeto_com_erro)
                                                                                      End Sub)
                                                                         End Sub)


            Exit Sub
        End Try

    End Sub


#End Region


#Region "Pesquisa Concluida Controlador"

    ''' <summary>
    ''' Ends the search that btnImprimir_Click started; it is the only place where the wait screen
    ''' is hidden after a successful search.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' Marks the event as handled so the controller knows the window has dealt with the result.
        e.Handled = True

        ' An exception carried by the event is shown after the wait screen hides, with the print
        ' button as the focus target and no slider switch.
        If e.Exception IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, CompleteCallBack:=Sub()
                                                                             S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                                            Tela_Em_Si,
                                                                            "Erro",
                                                                            e.Exception.Message,
                                                                            Nothing,
                                                                            Nothing,
                                                                            False,
                                                                            "",
                                                                            S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                                                            Nothing,
                                                                            btnImprimir)
                                                                         End Sub)
            Exit Sub
        End If

        ' Hidden without a callback, because the next step is to open the reports rather than show
        ' a dialog.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Espera)

        ' Set before Abrir_Relatorios runs, so the value is already in place when the reports
        ' open.
        Relatorio.Retorno_Foco = btnImprimir

        ' Runs only after a search without errors, and before Abrir_Relatorios, so whatever it
        ' prepares on the controller is ready when the reports open.
        Controlador.Retorna_Lista_Prod_Serv()

        Controlador.Abrir_Relatorios()

    End Sub
#End Region

    Private Sub Tela_Rel_Entradas_Saidas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set first and then cleared for every key not acted on, so those keys keep
        ' routing to the focused controls.
        e.Handled = True

        ' Masks the Control flag out of the current modifiers, so extra modifiers don't block it;
        ' for example Ctrl+Shift+P still counts as Ctrl+P.
        Dim Ctrl As Boolean = (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    ' Checking IsEnabled keeps the shortcut from printing while the button itself
                    ' is disabled.
                    If btnImprimir.IsEnabled = True Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the window through the same control-button bar the user can click.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Picks the user control of the current slider tab (index 0 is Geral, 1 is
    ''' Doc_Fiscais_Efetivacoes, any other index is Avancado) and moves focus forward into its first
    ''' focusable element.
    ''' </summary>
    Public Sub Setar_Foco()

        If Slider_Menu.SelectedIndex = 0 Then
            Dim tRequest As New TraversalRequest(FocusNavigationDirection.Next)
            Geral.UserControl.MoveFocus(tRequest)
        ElseIf Slider_Menu.SelectedIndex = 1 Then
            Dim tRequest As New TraversalRequest(FocusNavigationDirection.Next)
            Doc_Fiscais_Efetivacoes.UserControl.MoveFocus(tRequest)
        Else
            Dim tRequest As New TraversalRequest(FocusNavigationDirection.Next)
            Avancado.UserControl.MoveFocus(tRequest)
        End If

    End Sub

    Private Sub Tela_Rel_Entradas_Saidas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across calls on this instance; because WPF can raise
        ' Loaded again when the window is re-attached, this limits the initial focus to the first
        ' load.
        Static NotFirstPass As Boolean = False

        If NotFirstPass = True Then Exit Sub

        NotFirstPass = True

        Setar_Foco()
    End Sub

    ''' <summary>
    ''' Handled in the preview phase, so when Acoplado is False the double-click is swallowed before
    ''' the control-button bar or its children see it.
    ''' </summary>
    Private Sub Tela_Rel_Entradas_Saidas_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        If Acoplado = True Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub
End Class
