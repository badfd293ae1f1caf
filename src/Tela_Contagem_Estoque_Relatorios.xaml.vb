' Report screen for the stock count, using the parent's report controller as its DataContext. The
' print button or F2 starts a background task that waits 100 ms and then dispatches the
' controller's Pesquisar_Contagem onto the UI thread. Cancel or Escape hides the screen over 300
' ms and then focuses the parent's print button. On the first load only, focus moves to the next
' focusable element.
Imports System.Drawing.Printing
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports GrapeCity.ActiveReports.Export.Pdf
Imports S9_Classe_Dados

Public Class PlainScreen

#Region " ==Variaveis Locais== "
    Public Property _Tela_Pai As Tela_Contagem_Estoque

    Private WithEvents Controlador_Relatorio As Classe_Contagem_Estoque_Relatorio
#End Region

#Region " ==Eventos== "
    Private Sub Tela_Contagem_Estoque_Relatorios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only unlisted keys are passed on; F2 and Escape are consumed even when their button is
        ' disabled.
        e.Handled = True
        Select Case e.Key
            Case =Key.F2
                If B_Imprimir_Relatorio_Contagem.IsEnabled = True Then
                    Call B_Imprimir_Relatorio_Contagem_Click()
                End If
            Case Key.Escape
                If B_Cancelar_Relatorio_Contagem.IsEnabled = True Then
                    Call B_Cancelar_Relatorio_Contagem_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

#Region " ==Botoes== "
    Private Sub B_Imprimir_Relatorio_Contagem_Click() Handles B_Imprimir_Relatorio_Contagem.Click
        Iniciar_Impressao()
    End Sub
    Private Async Sub Iniciar_Impressao()
        Await Task.Run(Sub()
                           Thread.Sleep(100)
                           ' The controller call is sent back through the Dispatcher so it runs on
                           ' the UI thread, while the sleep waits on a worker thread. The Await
                           ' finishes once the call is queued, not when the search ends.
                           Me.Dispatcher.BeginInvoke(New Action(Sub() _Tela_Pai.Controlador_Contagem.Controlador_Relatorio.Pesquisar_Contagem()))
                       End Sub)
    End Sub
    Private Sub B_Cancelar_Relatorio_Contagem_Click() Handles B_Cancelar_Relatorio_Contagem.Click
        Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.B_Imprimir.Focus(), False, Nothing)
    End Sub
#End Region

    Private Sub Tela_Contagem_Estoque_Relatorios_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between Loaded events, so the focus move happens only on
        ' the first load.
        Static _focusHandled As Boolean = Nothing
        If _focusHandled Then
            Exit Sub
        End If

        _focusHandled = True

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Public Sub New(ByVal Tela_Pai As Tela_Contagem_Estoque)

        ' Chamada necessária para InitializeComponent().
        InitializeComponent()

        _Tela_Pai = Tela_Pai
        Controlador_Relatorio = Tela_Pai.Controlador_Contagem.Controlador_Relatorio
        ' Bindings on this screen resolve against the same report controller the parent uses, so
        ' both see the same state.
        DataContext = Controlador_Relatorio


    End Sub

End Class
