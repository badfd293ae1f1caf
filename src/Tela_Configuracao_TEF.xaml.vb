' Settings screen for choosing the TEF manager folder and saving it through a
' Classe_Configuracoes_TEF instance. A dirty checker enables OK only while changes are pending. F2
' acts as OK and Escape closes through the header, which asks before discarding changes.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes

Public Class Tela_Configuracao_TEF : Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Private WithEvents _DirtyChecker As New S9_DirtyChecker.DirtyChecker
    Private ReadOnly Property Controlador As Classe_Configuracoes_TEF = New Classe_Configuracoes_TEF

    Private Sub B_Seleciona_Caminho_TEF_Click(sender As Object, e As RoutedEventArgs) Handles B_Seleciona_Caminho_TEF.Click
        _DirtyChecker.PreviewEventos()
        Using dialogo As New Windows.Forms.FolderBrowserDialog
        With dialogo
            .SelectedPath = Controlador.CAMINHO_GERENCIADOR_PADRAO

            ' Cancelling the dialog or getting an empty path leaves the stored path unchanged.
            If .ShowDialog = Windows.Forms.DialogResult.OK AndAlso .SelectedPath <> String.Empty Then
                Controlador.CAMINHO_GERENCIADOR_PADRAO = .SelectedPath
                'esse if deve continuar aqui pois ao selecionar um caminho raiz, o mesmo não vem com uma divisória no final.
                If Controlador.CAMINHO_GERENCIADOR_PADRAO.EndsWith("\") = False Then
                    ' For example, "C:\TEF" is stored as "C:\TEF\".
                    Controlador.CAMINHO_GERENCIADOR_PADRAO += "\"
                End If
            End If
        End With
        End Using
    End Sub

    Private Async Sub Tela_Configuracao_TEF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Await Form_Controler.Configurar_Tela(Me)
    End Sub

    Private Async Sub B_Ok_Click() Handles B_Ok.Click
        Await Form_Controler.Tratar_Comando_Botao(Me)

        ' Saving happens only after the awaited button handling finishes.
        Controlador.Salvar_Configuracoe()
    End Sub

    Private Sub _DirtyChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DirtyChecker.DirtyChanged
        B_Ok.IsEnabled = e.Dirty
    End Sub

    Private Sub Tela_Configuracao_TEF_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and Case Else clears it so other keys keep
        ' propagating.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' F2 runs only while OK is enabled, and this call is not awaited.
                If B_Ok.IsEnabled = True Then B_Ok_Click()

            Case Key.Escape
                Cabecalho.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' Closing is cancelled when the user declines to discard unsaved changes.
        e.Cancelar = Not _DirtyChecker.Confirma_Cancelar_Alteracoes(B_Ok, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub


End Class
