' Docked screen for importing outgoing movements from a folder, and its buttons act on one
' Classe_Movimento_Importa_Saidas instance that is also the DataContext. Prosseguir loads and
' Importar imports, both awaited without blocking the screen. Cancelar stops the proceed step, and
' the folder button edits Caminho_Importacao.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Classes

Public Class Tela_Importacao_Saidas
    Inherits JaltaRioTela_Acoplavel


    ''' <summary>
    ''' Created with the screen and set as DataContext, so the bindings and the handlers share the
    ''' same state.
    ''' </summary>
    Private _Controlador As New Classe_Movimento_Importa_Saidas

    Public Sub New()
        InitializeComponent()
        DataContext = _Controlador
    End Sub
 

#Region "Controlador"

    Private Sub Tela_Importacao_Saidas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Async Sub keeps the screen responsive; Carregar_Tela shows an exception from Prosseguir
    ''' as a warning.
    ''' </summary>
    Private Async Sub B_Prosseguir_Click(sender As Object, e As RoutedEventArgs) Handles B_Prosseguir.Click
        Await Carregar_Tela()
    End Sub

    Private Async Sub B_Importar_Click(sender As Object, e As RoutedEventArgs) Handles B_Importar.Click
        Await Importar()
    End Sub

    Private Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        _Controlador.Cancelar_Prosseguir()
    End Sub

    Private Sub B_Selecionar_Caminho_Click(sender As Object, e As RoutedEventArgs) Handles B_Selecionar_Caminho.Click
        Dim Dialogo As New System.Windows.Forms.FolderBrowserDialog()

        Dialogo.SelectedPath = _Controlador.Caminho_Importacao

        Dialogo.ShowDialog()

        ' If the dialog is cancelled, SelectedPath keeps the value assigned before ShowDialog, so
        ' the path is left unchanged.
        _Controlador.Caminho_Importacao = Dialogo.SelectedPath

    End Sub

#End Region

End Class
