' Edits a configuration object bound as the window's DataContext, while a DirtyChecker watching
' Tela_Em_Si turns the save button on and off. A successful save persists the object and restarts
' the checker. Going back asks the checker to confirm discarding edits, then reverts the object
' and hides the window. F2 and Escape map to save and back.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes.Modulo_Animacoes
Public Class Tela_Funcionarios_Configuracoes
    Private _Tela_Pai As Tela_Funcionarios
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    Private _UC_Campos As UC_Funcionarios_Configuracoes_Abas_Mostrar
    Private _Configuracao As S9_Classes.Classe_Funcionarios_Configuracoes
    Public Sub New(Tela_Pai As Tela_Funcionarios, Configuracao As S9_Classes.Classe_Funcionarios_Configuracoes)

        InitializeComponent()
        _Tela_Pai = Tela_Pai
        _Configuracao = Configuracao
        Me.DataContext = _Configuracao

        _UC_Campos = Me.Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Configuracoes_Abas_Mostrar)()

        _DChecker.Container = Me.Tela_Em_Si
        _DChecker.Start()
    End Sub
    Private Sub B_Gravar_Config_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Config.Valida_Gravacao
        Try
            _Configuracao.Gravar()
            _DChecker.Start()
            Dim TmpTopo As New S9_Funcoes.Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.")
        Catch ex As Exception
            ' Reports the failure back to the save button through the event args.
            e.Ocorreu_Erro = True
            Dim TmpTopo As New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message)
        End Try
    End Sub
    Private Sub B_Voltar_Config_Click() Handles B_Voltar_Config.Click
        ' A False result leaves the window open with the edits intact.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Config) Then
            Exit Sub
        End If

        ' Reverts the bound object before hiding, so discarded edits do not stay in it.
        _Configuracao.Cancela_Alteracoes()
        Ocultar_Tela(Me, , , True)
    End Sub
    Private Sub Tela_Funcionarios_Configuracoes_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True
            ' The button is disabled while nothing is dirty, so F2 does nothing until a field
            ' changes.
            If Me.B_Gravar_Config.IsEnabled Then
                Me.B_Gravar_Config.Gravar()
            End If
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            Me.B_Voltar_Config_Click()
        End If
    End Sub
    Private _Load As Boolean
    Private Sub Tela_Funcionarios_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire more than once, but only the first one restarts the checker.
        If _Load Then Exit Sub
        _Load = True
        _DChecker.Start()
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar_Config.IsEnabled = e.Dirty
    End Sub
End Class
