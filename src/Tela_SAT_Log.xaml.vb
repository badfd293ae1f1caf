' Screen for querying, exporting to a text file and e-mailing logs through a
' Classe_SAT_Extrair_Logs controller, which is also the data context for its bindings. Each of the
' three buttons goes through a click handler into an Async Sub. That Async Sub awaits the matching
' controller operation and shows any failure in a small error dialog that returns focus to the
' same button. Escape closes the screen only while it is enabled.
Imports S9_Classes
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Funcoes

Public Class Tela_SAT_Log
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' The instance created here is replaced in the constructor, so the controller the bindings see
    ''' is the one created there.
    ''' </summary>
    Property Controlador As Classe_SAT_Extrair_Logs = New Classe_SAT_Extrair_Logs

    Sub New()
        InitializeComponent()

        ' DataContext holds the object reference, so assigning a new Controlador later would not
        ' rebind the XAML; both would have to be updated together.
        Controlador = New Classe_SAT_Extrair_Logs
        Me.DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Putting focus on the query button at load lets the keyboard trigger a query right away.
    ''' </summary>
    Private Sub Tela_SAT_Log_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.B_Consulta.Focus()
    End Sub

    ''' <summary>
    ''' Executar handles the query's own failures inside its Try; this handler gets control back as
    ''' soon as Executar reaches its first Await.
    ''' </summary>
    Private Sub B_Consultar_Click(sender As Object, e As RoutedEventArgs) Handles B_Consulta.Click
        Try
            Executar()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           ex.Message,
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                           Retorno_Foco:=B_Consulta
                           )
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the query button, with focus returned to the export button on error.
    ''' </summary>
    Private Sub B_Exportar_TXT_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar_TXT.Click
        Try
            Exportar_Log()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           ex.Message,
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                           Retorno_Foco:=B_Exportar_TXT
                           )
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern again, with focus returned to the e-mail button on error.
    ''' </summary>
    Private Sub B_Envio_Por_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Envio_Por_Email.Click
        Try
            Enviar_Log_Por_Email()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           ex.Message,
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                           Retorno_Foco:=B_Envio_Por_Email
                           )
        End Try
    End Sub

    ''' <summary>
    ''' Awaiting keeps the UI thread free while the controller queries, and any exception from
    ''' Efetuar_Consulta ends in this Catch instead of escaping the Async Sub.
    ''' </summary>
    Private Async Sub Executar()
        Try
            Await Controlador.Efetuar_Consulta()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                         Tela_Em_Si,
                         "Erro",
                         ex.Message,
                         Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                         Retorno_Foco:=B_Consulta
                         )
        End Try
    End Sub

    ''' <summary>
    ''' The export runs inside the controller; this method only awaits it and reports its error
    ''' message.
    ''' </summary>
    Private Async Sub Exportar_Log()
        Try
            Await Controlador.Exportar_Log()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                        Tela_Em_Si,
                        "Erro",
                        ex.Message,
                        Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                        Retorno_Foco:=B_Exportar_TXT
                        )

        End Try
    End Sub

    Private Async Sub Enviar_Log_Por_Email()
        Try
            Await Controlador.Enviar_Log_Por_Email()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                        Tela_Em_Si,
                        "Erro",
                        ex.Message,
                        Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                        Retorno_Foco:=B_Envio_Por_Email
                        )
        End Try
    End Sub

    ''' <summary>
    ''' Shows a small, centered dialog; when no Retorno_Foco is passed, the callback moves keyboard
    ''' focus to the next element in tab order.
    ''' </summary>
    Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)
        Dialogo.Exibir(Tela_Raiz,
                      Tela_Em_Si,
                      Titulo,
                      Mensagem,
                      Nothing,
                      Nothing,
                      False,
                      "",
                      Tamanhos_Dialogo_Modal.Pequeno,
                      Nothing,
                      Retorno_Foco,
                      Sub()
                          If Retorno_Foco Is Nothing Then Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                      End Sub,
                      "",
                      TextAlignment.Center,
                      Dialogo_Erro,
                      True,
                      False
                      )
    End Sub

    ''' <summary>
    ''' Handled is set to True first and reset for every other key, so only Escape is consumed and
    ''' all other keys keep routing normally.
    ''' </summary>
    Private Sub Tela_SAT_Log_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                If Me.IsEnabled Then Cabecalho.Fechar()
            Case Else : e.Handled = False
        End Select
    End Sub

End Class
