''' <summary>
''' Sets up a dockable screen whose bindings read a fiscal controller preset to the synthetic print
''' type. The button or F2 runs the controller's generation on a background task and shows any
''' failure in a small modal dialog. Focus goes to the type combo on load and after each run, and
''' Escape closes the screen.
''' </summary>
Public Class UC_Fiscal_Rel_LMF
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Dim Controlador As S9_Classes.Classe_Fiscal_LMF

    Dim Foco_Inicial As UIElement

    Sub New(ByVal Tela_Raiz_Pai As Grid, ByVal Tela_Em_Si_Pai As Grid)
        InitializeComponent()

        Controlador = New S9_Classes.Classe_Fiscal_LMF

        Controlador.Tipo = S9_Ambiente.Enumerador.Fiscal_Tipo_Imprime_MF.SINTETICO

        DataContext = Controlador

        Foco_Inicial = Combo_Tipo

    End Sub
#Region "Métodos Privados"
    Private Async Sub B_Gerar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Gerar.Click

        Try
            ' Runs off the UI thread. An exception thrown inside comes back at Await, so the Catch
            ' below still handles it.
            Await Task.Run(Sub() Controlador.Gerar())
        Catch ex As Exception
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", ex.Message, B_Gerar, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)
        End Try
        Foco_Inicial.Focus()

    End Sub

    Private Sub UC_Fiscal_Rel_LMF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Assumes the key is handled, then undoes that for unlisted keys so they keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gerar.IsEnabled Then B_Gerar_Click(sender, e)
            Case Key.Escape
                Fechar(False)
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Fiscal_Rel_LMF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Foco_Inicial.Focus()
    End Sub

#End Region

End Class
