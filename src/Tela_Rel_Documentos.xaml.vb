' A WPF screen that asks its controller to search for documents and then open the resulting
' reports. The controller is also the data context for the XAML bindings. Ctrl+P and the Imprimir
' button both start the search, and Escape closes the screen. When the controller raises
' Pesquisa_Concluida, an error is shown in a modal dialog. Otherwise a circular wait screen is
' shown, and its callback queues the report opening on the UI dispatcher.
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes
Imports System.Windows.Controls

Public Class Tela_Rel_Documentos

#Region "Atributos"

    ''' <summary>
    ''' Classe Controladora da Tela
    ''' </summary>    
    Private WithEvents Controlador As New Classe_Documentos_Relatorio
#End Region

    Public Sub New()
        InitializeComponent()
        ' The controller is assigned after InitializeComponent, so bindings resolve against it.
        DataContext = Controlador
    End Sub

#Region "Entradas"

#Region "Teclado"

    ''' <summary>
    ''' KeyDown da Tela. Será tratado aqui os comandos via teclado.
    ''' Ações do Usuario
    ''' </summary>        
    Private Sub Tela_Rel_Documentos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and each branch that does nothing sets it back to
        ' False so the key keeps routing.
        e.Handled = True
        Dim Controle As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Controle Then
                    ' Ctrl+P only searches while the print button is enabled, so the keyboard
                    ' follows the same state as the button.
                    If btnImprimir.IsEnabled Then
                        Controlador.Pesquisar_Documentos()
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

#End Region

#Region "Tela"

    ''' <summary>
    ''' Evento Load da Tela
    ''' Ações de Usuário
    ''' </summary>    
    Private Sub Tela_Rel_Documentos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag persists across Loaded events, which can fire more than once, so the
        ' combo box gets focus only the first time.
        Static _focusRequested As Boolean = False

        If _focusRequested Then Exit Sub
        _focusRequested = True

        cboTipoDocumentos.Focus()
    End Sub

#Region "Imprimir"

    ''' <summary>
    ''' Cliclo no botão "Imprimir"
    ''' Ações de Usuário
    ''' </summary>    
    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Controlador.Pesquisar_Documentos()
    End Sub
#End Region

#End Region

#End Region

#Region "Pesquisa Concluida"

    ''' <summary>
    ''' Trata quando a pesquisa é concluida
    ''' Bloco Com Retorno Assincrono
    ''' </summary>    
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        If e.Exception IsNot Nothing Then
            ' When the dialog closes, focus moves to the next element, and no report is opened.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Caso não tenha Exceção

        Dim Tela_Aguarde As New Espera_Circular

        Exibir_Tela(Tela_Aguarde, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                    Async Sub()
                        ' The background task only posts work back to the dispatcher, where the
                        ' focus return target is set before the reports open.
                        Await Task.Run(Sub()
                                           Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                     S9_Classes.Relatorio.Retorno_Foco = btnImprimir
                                                                                     Controlador.Abrir_Relatorios()
                                                                                 End Sub))
                                       End Sub)
                    End Sub, Nothing, True, Nothing)
    End Sub

#End Region

End Class
