' WPF screen for a SAT log report that uses its controller as the data context, focuses the type
' combo once on first load, and runs the report on a background task when printing is requested by
' button or Ctrl+P. A missing required field is shown in an "Atenção" dialog, and any other
' failure in an "Erro" dialog; Escape closes the screen.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Excecao.Excecoes

''' <summary>
''' Interaction logic for Tela_Relatorio_SAT_Log.xaml
''' </summary>
Partial Class Tela_Relatorio_SAT_Log
    Inherits JaltaRioTela_Acoplavel

    Public WithEvents Controlador As New Classe_Relatorio_Sat_Log

    Private Tela_Espera As New S9_Funcoes.Espera_Circular

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' Set after InitializeComponent so the bindings in the markup resolve against the
        ' controller.
        DataContext = Controlador
    End Sub

    Private Sub Tela_Relatorio_SAT_Log_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' Starts as handled; the branches for keys this screen does not act on reset it to False
        ' so those keys keep their normal behaviour.
        e.Handled = True

        Dim Ctrl_Pressionada As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl_Pressionada Then
                    If B_Imprimir.IsEnabled = True Then
                        Imprimir()
                        Exit Select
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

    Private Sub Tela_Relatorio_NfCe_Emitidas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls, so a repeated Loaded event does not move
        ' focus again.
        Static _loadedOnce As Boolean = False

        If _loadedOnce Then Exit Sub

        _loadedOnce = True
        Combo_Tipo.Focus()
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        Imprimir()
    End Sub

    Private Async Sub Imprimir()
        Try
            ' Runs the report off the UI thread; an exception it throws resurfaces at this Await
            ' and reaches the handlers below.
            Await Task.Run(Sub() Controlador.Abrir_Relatorio())
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Combo_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Combo_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End Try
    End Sub
End Class
