' A docked WPF screen for printing a report of issued NF-e, whose bindings read from the
' Controlador instance set as its DataContext. Printing starts from the print button or Ctrl+P.
' Either path calls Controlador.Pesquisar_NFe and writes a log entry. A blank required date is
' reported on the matching date control. When the controller raises Pesquisa_Concluida, the screen
' shows either the error or a wait animation whose callback opens the reports. Escape closes the
' screen, and a help popup is tied to its own button.
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Excecao

Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation

Imports JaltaRio_Classe_Dados
Imports JaltaRioControls

Public Class Tela_Relatorio_Nfe_Emitidas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Propriedades"

    ''' <summary>
    ''' WithEvents is what lets Controlador_Pesquisa_Concluida attach through Handles, and the
    ''' constructor makes this same instance the DataContext.
    ''' </summary>
    Public WithEvents Controlador As Classe_NFe_Relatorio = New Classe_NFe_Relatorio

    ''' <summary>
    ''' One wait animation instance is created per screen and reused on every completed search.
    ''' </summary>
    Dim Tela_Espera As Espera_Circular = New Espera_Circular

#End Region

#Region "Construtores"

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        Me.DataContext = Controlador

    End Sub

#End Region

#Region "Eventos Internos"

    Private Sub Tela_Relatorio_Nfe_Emitidas_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front. Only Ctrl+P and Escape keep it that way, and every
        ' other key resets it to False so it keeps routing to other handlers.
        e.Handled = True

        Dim Tecla_ctrl As Boolean = ((System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And System.Windows.Input.ModifierKeys.Control) = System.Windows.Input.ModifierKeys.Control)

        Select Case e.Key
            Case Key.P
                If Tecla_ctrl = True Then

                    ' The shortcut checks IsEnabled, so Ctrl+P cannot print while the button is
                    ' disabled.
                    If B_Imprimir.IsEnabled = True Then
                        B_Imprimir_Click()
                    End If

                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Relatorio_Nfe_Emitidas_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A Static local lives for the life of this instance, so the focus move below runs only on
        ' the first Loaded even if the screen is loaded again.
        Static jaCarregado As Boolean = False

        If jaCarregado = True Then Return
        jaCarregado = True

        Busca_Filial.Focus()

    End Sub

#End Region

#Region "Eventos JaltaRioControls" 'Como clique, alt focus, topbuttons entre outros (controles em si que disparam eventos)

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        ' Opens the branch search dialog. It passes the text already typed in Busca_Filial,
        ' Data_Inicial and the Busca_Filial control, and leaves the remaining arguments empty.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, _
                          "Filiais - Busca", _
                          Data_Inicial, _
                          Nothing, _
                          Busca_Filial.Text, _
                          Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, _
                          Busca_Filial)

    End Sub

#End Region

#Region "Rotinas"

    ''' <summary>
    ''' Takes no parameters so the KeyDown handler can call it directly as well as through the Click
    ''' event.
    ''' </summary>
    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click

        Dim Msg_Retorno As String = ""
        Dim o_Item_Foco As Object = Nothing
        Dim Msg_Log As String = ""

        Try

            ' If Pesquisar_NFe throws, the log line below is skipped.
            Controlador.Pesquisar_NFe()

            Msg_Log = "Imprimiu relatório"
            Log.Escrever([Enum].Modulo.Movimento, _
                             [Enum].Telas.Relatorio_NFE_Emitidas, _
                             [Enum].Acao_INTERMEDIARIO.Imprimiu, _
                             Msg_Log)

        Catch exc As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Only the two date field names are mapped. Any other field name leaves the message
            ' empty and no control to focus.
            Select Case exc.Nome_Campo
                Case "Data Inicial"
                    o_Item_Foco = Data_Inicial
                    Data_Inicial.Mensagem_Erro = exc.Message
                    Msg_Retorno = exc.Message
                Case "Data Final"
                    o_Item_Foco = Data_Final
                    Data_Final.Mensagem_Erro = exc.Message
                    Msg_Retorno = exc.Message
            End Select

            Dim sla As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Msg_Retorno, , , , , , , o_Item_Foco)

        Catch ex As Exception
            ' o_Item_Foco is always Nothing here, because only the validation Catch assigns it.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , o_Item_Foco)
        End Try

    End Sub

#End Region

#Region "Eventos Controlador"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        ' On a failed search the dialog's callback moves focus to the next element, and Return
        ' skips the wait animation.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, CallBack:=Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)))
            Return
        End If

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Espera, _
                                               Tela_Raiz, _
                                               Tela_Em_Si, _
                                               False, _
                                               300, , True, _
                                               CallBack:=Async Sub()
                                                             ' The callback hops to a pool thread only to queue
                                                             ' work back on the UI thread through BeginInvoke,
                                                             ' since Relatorio and Controlador.Abrir_Relatorios
                                                             ' are used from the dispatcher.
                                                             Await Task.Run(Sub()
                                                                                Me.Dispatcher.BeginInvoke(Sub()
                                                                                                              ' Set before Abrir_Relatorios runs, so the value is
                                                                                                              ' in place when the reports open.
                                                                                                              Relatorio.Retorno_Foco = B_Imprimir
                                                                                                              Controlador.Abrir_Relatorios()
                                                                                                          End Sub)
                                                                            End Sub)
                                                         End Sub)

    End Sub

#End Region

    Private Sub B_Ajuda_NFe_Relatorio_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_NFe_Relatorio.MouseUp

        ' The Static popup reference survives between clicks. A new one is built only when none
        ' exists or the current one is closing, so repeated clicks do not stack popups.
        Static Ajuda As S9_Telas.Ajuda_Relatorio_Nfe_Emitidas

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioPopup_Situacao.Fechando Then

            Ajuda = New S9_Telas.Ajuda_Relatorio_Nfe_Emitidas()
            Ajuda.Mostrar(Me, B_Ajuda_NFe_Relatorio)
        End If
    End Sub

End Class
