' A dockable screen that generates the MFD mirror through a Classe_Fiscal_Espelho_MFD controller
' bound as the DataContext. The Gerar button or F2 runs the controller's Gerar on a background
' task, without any confirmation, and shows errors in a modal dialog. Escape closes the screen,
' and on load focus goes to Data_Inicial.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Fiscal_Rel_Espelho_MFD
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Controlador As S9_Classes.Classe_Fiscal_Espelho_MFD

    Private Foco_Inicial As UIElement

    Public Sub New(Tela_Raiz_Pai As Grid, Tela_Em_Si_Pai As Grid)
        ' Chamada necessária pelo designer.
        InitializeComponent()
        ' The focus target is captured after InitializeComponent, because named elements exist
        ' only once it has run. Loaded then uses it.
        Me.Foco_Inicial = Me.Data_Inicial

        Controlador = New S9_Classes.Classe_Fiscal_Espelho_MFD

        Me.DataContext = Controlador

    End Sub

    Private Async Sub B_Gerar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar.Click

        Try
            ' The await resumes on the UI thread, so the catch can safely show the dialog anchored
            ' to B_Gerar.
            Await Task.Run(AddressOf GerarPeloControlador)
        Catch ex As Exception
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", ex.Message, B_Gerar, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)
        End Try

    End Sub

    Private Sub GerarPeloControlador()

        Controlador.Gerar()

    End Sub

    ''' <summary>
    ''' This is KeyDown, not PreviewKeyDown, so a key that a focused child has already handled never
    ''' reaches this switch.
    ''' </summary>
    Private Sub UC_Fiscal_Rel_Espelho_MFD_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gerar.IsEnabled = True Then B_Gerar_Click(sender, e)
            Case Key.Escape
                Fechar(False)
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub UC_Fiscal_Rel_Espelho_MFD_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Foco_Inicial.Focus()

    End Sub

    Private Sub Por_COO_Checked(sender As Object, e As RoutedEventArgs) Handles Por_COO.Checked
        ' The null check guards against Checked being raised during XAML loading, before
        ' COO_Inicial is assigned.
        If COO_Inicial IsNot Nothing Then
            COO_Inicial.Focus()
            COO_Inicial.SelectionLength = 0
        End If
    End Sub

    Private Sub Por_Data_Checked(sender As Object, e As RoutedEventArgs) Handles Por_Data.Checked
        If Data_Inicial IsNot Nothing Then
            Data_Inicial.Focus()
            Data_Inicial.SelectionLength = 0
        End If
    End Sub

End Class
