' Builds a stock report screen: two filter user controls are taken from the slider menu, and a
' report controller serves as the data context. The print button, or Ctrl+P, asks the controller
' to search. Validation failures come back as exceptions carrying a field name, which is mapped to
' the control that gets the message and focus. If the call returns without error, a wait screen is
' shown. The controller's Pesquisa_Concluida handler then opens the reports with the branch's
' small logo and hides that wait screen.
Imports System.Printing
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Public Class Tela_Rel_Estoque

#Region "Identificação/Descrição"
    ' Descricão: Tela responsável para criar filtros para processar o relatório de estoque
#End Region

#Region " Atributos Principais "
    ''' <summary>
    ''' Controller holding the filters and results; the constructor binds both DataContext and the
    ''' completion handler to this instance.
    ''' </summary>
    Private _Controlador As New Classe_Estoque_Relatorio
    Private _UC_Rel_Estoque_Geral As Uc_Rel_Estoque_Geral
    Private _UC_Rel_Estoque_Selecoes As UC_Rel_Estoque_Selecoes

    ''' <summary>
    ''' Shown at the end of a print request that raised no error, and hidden by the completion
    ''' handler or by the generic error branch.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

    Public ReadOnly Property UC_Rel_Estoque_Geral As Uc_Rel_Estoque_Geral
        Get
            Return _UC_Rel_Estoque_Geral
        End Get

    End Property

    Public ReadOnly Property UC_Rel_Estoque_Selecoes As UC_Rel_Estoque_Selecoes
        Get
            Return _UC_Rel_Estoque_Selecoes
        End Get

    End Property

    ''' <summary>
    ''' Setting a new controller after construction does not change DataContext or move the
    ''' Pesquisa_Concluida handler.
    ''' </summary>
    Public Property Controlador As Classe_Estoque_Relatorio
        Get
            Return _Controlador
        End Get
        Set(ByVal value As Classe_Estoque_Relatorio)
            _Controlador = value
        End Set
    End Property

#End Region

#Region " Construtor "

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada de InitializeComponent().             
        _UC_Rel_Estoque_Geral = Slider_Menu.Retorna_UserControl(Of Uc_Rel_Estoque_Geral)()
        _UC_Rel_Estoque_Selecoes = Slider_Menu.Retorna_UserControl(Of UC_Rel_Estoque_Selecoes)()

        ' Filter bindings in the markup resolve against the controller from here on.
        Me.DataContext = Controlador

        ' Runs after a search finishes, and hands its work to a UiCallback that is invoked at
        ' once.
        AddHandler Controlador.Pesquisa_Concluida, Sub()
                                                       Call New UiCallback(Sub()
                                                                               Dim Logotipo As String = ""
                                                                               Logotipo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                                                               ' Hands the print button to the report as its
                                                                               ' Retorno_Foco before the reports are opened.
                                                                               Relatorio.Retorno_Foco = Me.btnImprimir
                                                                               ' The controller's own result list is passed in with
                                                                               ' the logo, so the report shows the data from the
                                                                               ' last search.
                                                                               Controlador.Abrir_Relatorios(Controlador.Lista, Logotipo)
                                                                               Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
                                                                           End Sub).Invoke()
                                                   End Sub
    End Sub

#End Region


#Region " Métodos "

    ''' <summary>
    ''' Starts a search and logs the print with the report type's name, or shows a dialog for a
    ''' validation failure, depending on the exception type.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim FocusControl As System.Windows.Controls.Control = Nothing
        Dim UserControl_Render As System.Windows.Controls.UserControl = Nothing

        Try

            Controlador.Pesquisar_Estoque()
            Dim Mensagem As String = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)
            ' Only reached when Pesquisar_Estoque returns without throwing.
            Log.Log.Escrever(Log.Enum.Modulo.Estoque, Log.Enum.Telas.Classe_Estoque_Relatorio, Log.Enum.Acao_INTERMEDIARIO.Imprimir, Mensagem)

        Catch ex As Campo_Incorreto

            ' Maps the exception's field name to a control. For example, "Localização" puts a
            ' warning on cboSituacao and selects the general filter control when the dialog
            ' closes.
            Select Case ex.Nome_Campo

                Case "Localização"
                    FocusControl = Me._UC_Rel_Estoque_Geral.cboSituacao
                    Me._UC_Rel_Estoque_Geral.cboSituacao.Mensagem_Atencao = ex.Message
                    UserControl_Render = Me._UC_Rel_Estoque_Geral

                Case "Filial Acesso"
                    FocusControl = Me._UC_Rel_Estoque_Geral.Text_Filial
                    Me._UC_Rel_Estoque_Geral.Text_Filial.Mensagem_Erro = ex.Message

            End Select

            ' FocusControl is passed to the dialog. It stays Nothing when the field name matches
            ' no case.
            Dim Caixa_Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, FocusControl, False, "", True, False)

            If Caixa_Dialogo IsNot Nothing Then

                ' When the dialog closes, the slider menu brings up the control that holds the bad
                ' field and focuses it.
                AddHandler Caixa_Dialogo.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs) Me.Slider_Menu.Seleciona_UserControl(Of System.Windows.Controls.UserControl)(UserControl_Render, FocusControl)

            End If

            ' Leaving here keeps the wait screen from being shown for a failed validation.
            Exit Sub

        Catch ex As Campo_Obrigatorio_Branco

            Select Case ex.Nome_Campo

                Case "Filial"
                    FocusControl = Me._UC_Rel_Estoque_Geral.Text_Filial
                    Me._UC_Rel_Estoque_Geral.Text_Filial.Mensagem_Erro = ex.Message
                    UserControl_Render = Me._UC_Rel_Estoque_Geral
                    Dim Caixa_Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, FocusControl, False, "", True, False)

                    If Caixa_Dialogo IsNot Nothing Then

                        AddHandler Caixa_Dialogo.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs) Me.Slider_Menu.Seleciona_UserControl(Of System.Windows.Controls.UserControl)(UserControl_Render, FocusControl)

                    End If

                    Exit Sub

            End Select

        Catch ex As Campo_Corporate

            Select Case ex.Nome_Campo

                ' A controller error, shown with an "Erro" title rather than "Atenção".
                Case "Trocar Codigo"
                    FocusControl = Me._UC_Rel_Estoque_Geral.cbo_Trocar
                    Me._UC_Rel_Estoque_Geral.cbo_Trocar.Mensagem_Erro = ex.Message
                    UserControl_Render = Me._UC_Rel_Estoque_Geral

                Case "Trocar a unidade de venda por"
                    FocusControl = Me._UC_Rel_Estoque_Geral.cboSituacao
                    Me._UC_Rel_Estoque_Geral.cboSituacao.Mensagem_Erro = ex.Message
                    UserControl_Render = Me._UC_Rel_Estoque_Geral

            End Select

            Dim Caixa_Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, FocusControl, False, "", True, False)

            If Caixa_Dialogo IsNot Nothing Then

                AddHandler Caixa_Dialogo.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs) Me.Slider_Menu.Seleciona_UserControl(Of System.Windows.Controls.UserControl)(UserControl_Render, FocusControl)

            End If

            Exit Sub

        Catch ex As Exception

            ' Any other exception is shown in a generic dialog, and the wait screen is hidden as
            ' well.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, FocusControl, Nothing, "", TextAlignment.Center, False, True, False)
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

            Exit Sub

        End Try

        ' Reached only when no exception was caught. The completion handler hides this screen
        ' again.
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Tela_Estoque_Relatorio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled first and reset in Case Else, so Ctrl+P and Escape go no further.
        e.Handled = True

        ' Reads the modifier state from the keyboard device, not from the event arguments.
        Dim Ctrl_Apertado As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            Case Key.P

                ' P without Ctrl is released to the focused control.
                If Ctrl_Apertado Then

                    ' Follows the button's enabled state, so the shortcut cannot print while the
                    ' button is disabled.
                    If Me.btnImprimir.IsEnabled Then

                        btnImprimir_Click()

                    End If

                Else
                    e.Handled = False
                End If

            Case Key.Escape

                ' Escape closes the screen through its control bar.
                Me.Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Swallows double-clicks on the control bar during the preview phase, so they never reach
        ' it.
        e.Handled = True
    End Sub

#End Region

    Private Sub Tela_Estoque_Relatorio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' In an instance method this Static is kept per instance, and after the first Loaded it is
        ' True, so later Loaded events return at once.
        Static Primeira_vez As Boolean = False
        If Primeira_vez Then
            Exit Sub
        End If
        Primeira_vez = True
        ' Moves keyboard focus to the next element in tab order, so the screen opens with a
        ' focused input.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub
End Class
