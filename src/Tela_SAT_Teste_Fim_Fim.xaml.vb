' Screen that runs an end-to-end test through a Classe_SAT_Teste_Fim_a_Fim controller, which is
' also the data context for its bindings. The B_Comunicacao button leads to an Async Sub that
' awaits Efetuar_Test. That Async Sub shows any failure in a small error dialog and then puts
' focus back on the screen. Escape closes the screen only while it is enabled.
Imports s9_classes
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Funcoes

Public Class Tela_SAT_Teste_Fim_Fim
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' The instance created here is replaced in the constructor, so the controller the bindings see
    ''' is the one created there.
    ''' </summary>
    Property Controlador As Classe_SAT_Teste_Fim_a_Fim = New Classe_SAT_Teste_Fim_a_Fim
    Dim _Tela_Espera As Espera_Cinza

    Sub New()
        InitializeComponent()

        Controlador = New Classe_SAT_Teste_Fim_a_Fim
        Me.DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Executar reports test failures itself; this handler gets control back once Executar reaches
    ''' its Await.
    ''' </summary>
    Private Sub B_Consultar_Click(sender As Object, e As RoutedEventArgs) Handles B_Comunicacao.Click
        Try
            Executar()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           ex.Message,
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                           Retorno_Foco:=B_Comunicacao
                           )
        End Try
    End Sub

    ''' <summary>
    ''' Me.Focus runs after the Try whether the test succeeded or failed, so keyboard focus ends on
    ''' the screen, where the KeyDown handler can catch Escape.
    ''' </summary>
    Private Async Sub Executar()
        Try
            Await Controlador.Efetuar_Teste()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                         Tela_Em_Si,
                         "Erro",
                         ex.Message,
                         Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                         Retorno_Foco:=B_Comunicacao
                         )
        End Try
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Shows a small, centered dialog; when Retorno_Foco is Nothing, the callback moves focus to
    ''' the next element in tab order.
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

    Private Sub Tela_SAT_Teste_Fim_Fim_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.B_Comunicacao.Focus()
    End Sub

    ''' <summary>
    ''' Only Escape is marked handled; every other key has Handled reset to False and keeps routing.
    ''' </summary>
    Private Sub Tela_SAT_Consultar_Status_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                If Me.IsEnabled Then Cabecalho.Fechar()
            Case Else : e.Handled = False
        End Select
    End Sub
End Class
