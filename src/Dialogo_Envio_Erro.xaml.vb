' Lets the user report an error held by a Classe_Envio_Erros controller, which is also the
' DataContext. The user can capture an image of Container_Tela and send it with the error, send
' without images, copy the error text to the clipboard, or shut the application down. Sending goes
' through the controller's ModuleError, and its Processo_Envio_Email_Concluido event hides the
' waiting indicator on the UI thread. OnClosing cancels every close unless Botao_Nao_Enviar_Click
' has set _Fechando first. F2 and F3 trigger the two send buttons.
Imports System.Windows
Imports S9_Classes
Imports System.Windows.Input
Imports System.ComponentModel
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Partial Public Class ErrorSendDialog
    Public Property Container_Tela As DependencyObject

    Private WithEvents _Controlador As Classe_Envio_Erros
    ''' <summary>
    ''' Becomes True only in Botao_Nao_Enviar_Click. While it is False, OnClosing cancels every
    ''' attempt to close the window.
    ''' </summary>
    Private _Fechando As Boolean
    Private _Espera As Espera_Circular

    Public ReadOnly Property Controlador As Classe_Envio_Erros
        Get
            Return _Controlador
        End Get
    End Property

    Public Sub New(Controlador_Erro As Classe_Envio_Erros)
        InitializeComponent()
        _Fechando = False
        _Controlador = Controlador_Erro

        ' Binding to the controller lets the XAML read the error data straight from
        ' Classe_Envio_Erros.
        DataContext = Controlador
    End Sub

    Private Sub Botao_Tirar_Foto_Enviar_Click() Handles Botao_Tirar_Foto_Enviar.Click
        ' With no container there is nothing to capture, so the user is only warned that the
        ' system will end.
        If Container_Tela Is Nothing Then
            Dim x = New Dialogo(Tela_Raiz,
                                Tela_Em_Si,
                                "Atenção",
                                "Não será possível enviar a foto do sistema e o erro, seu sistema será encerrado.",
                                Nothing,
                                Nothing,
                                False,
                                "",
                                Tamanhos_Dialogo_Modal.MD,
                                Nothing,
                                Nothing,
                                False,
                                "",
                                True,
                                False)
            ' Shutdown waits until the warning dialog raises Dialogo_Concluido, so the user sees
            ' the message first.
            AddHandler x.Dialogo_Concluido, Sub() System.Windows.Application.Current.Shutdown()
            Exit Sub
        End If

        Call Tirar_Foto_Enviar(Container_Tela)
    End Sub
    ''' <summary>
    ''' Prints Container_Tela to a bitmap and passes it, with the manual-error message, to
    ''' ModuleError. Nao_Enviar_Imagens is passed through unchanged. If the capture or the send
    ''' throws, the exception's message is shown and the application shuts down once that dialog
    ''' completes.
    ''' </summary>
    Private Async Sub Tirar_Foto_Enviar(Optional Container_Tela As DependencyObject = Nothing,
                                        Optional Nao_Enviar_Imagens As Boolean = False)
        Try
            Dim Imagem_Erro = Bitmap_Controls.Print_Bitmap(Container_Tela)
            Controlador.ModuleError(Nothing, Nothing, ConstantException.msg_Erro_Manual, Nothing, Imagem_Erro, , Nao_Enviar_Imagens)
        Catch ex As Exception
            ' The error dialog is queued on the Dispatcher so it is built on the UI thread.
            Dispatcher.BeginInvoke(Sub()
                                       Dim Dialogo_Erro = New Dialogo(Tela_Raiz,
                                                                      Tela_Em_Si,
                                                                      "Atenção",
                                                                      ex.Message,
                                                                      Nothing,
                                                                      Nothing,
                                                                      False,
                                                                      "",
                                                                      Tamanhos_Dialogo_Modal.MD,
                                                                      Nothing,
                                                                      Nothing,
                                                                      False,
                                                                      "",
                                                                      True,
                                                                      False)
                                       AddHandler Dialogo_Erro.Dialogo_Concluido, Sub() System.Windows.Application.Current.Shutdown()
                                   End Sub)
        End Try
    End Sub
    Private Sub Botao_Nao_Enviar_Click() Handles Botao_Nao_Enviar.Click
        _Fechando = True
        Application.Current.Shutdown()
    End Sub
    Private Sub Botao_Copiar_Clipboard_Click() Handles Botao_Copiar_Clipboard.Click
        ' Copies the controller's accumulated Mensagens_Erro text, whatever the send state.
        Clipboard.SetText(Controlador.Mensagens_Erro)
    End Sub
    Private Sub Botao_Apenas_Enviar_Click() Handles Botao_Apenas_Enviar.Click
        ' The bitmap is still captured here; the True flag only tells ModuleError not to send
        ' images.
        Tirar_Foto_Enviar(Container_Tela, True)
    End Sub

    Private Sub _Controlador_Processo_Envio_Email_Concluido(ByVal Excecao As Exception) Handles _Controlador.Processo_Envio_Email_Concluido
        Dispatcher.BeginInvoke(Sub()
                                   Call Modulo_Animacoes.Ocultar_Tela(_Espera, , , , , False, Nothing)
                               End Sub)
    End Sub
    Private Sub Dialogo_Envio_Erro_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Each key is marked handled up front. Only keys that reach Case Else are released to
        ' other handlers, which is how Escape is swallowed.
        e.Handled = True

        ' Modifier plus F4 arrives as a system key and is routed to the "don't send" path. That
        ' path sets _Fechando, so the close is not cancelled.
        If Teclado.IsKeyDown(Keyboard.PrimaryDevice, JaltaRio_Funcoes.Teclado.Teclas_Sistema.Modificador) AndAlso e.SystemKey = Key.F4 Then
            Botao_Nao_Enviar_Click()
            Exit Sub
        End If

        Select Case e.Key
            Case Key.F2
                ' The IsEnabled checks stop a shortcut from triggering a button the UI has
                ' disabled.
                If Botao_Tirar_Foto_Enviar.IsEnabled Then
                    Botao_Tirar_Foto_Enviar_Click()
                End If

            Case Key.F3
                If Botao_Apenas_Enviar.IsEnabled Then
                    Botao_Apenas_Enviar_Click()
                End If

            Case Key.Escape
                'Não fecha manualmente: é preciso tirar foto ou aceitar o envio do erro

            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub Dialogo_Envio_Erro_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls. Loaded can fire more than once, but focus
        ' is set only on the first one.
        Static _focusApplied As Boolean

        If _focusApplied Then
            Exit Sub
        Else
            _focusApplied = True
        End If

        Botao_Tirar_Foto_Enviar.Focus()
    End Sub
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        ' Cancels the close whenever _Fechando is False.
        e.Cancel = Not _Fechando
    End Sub
End Class
