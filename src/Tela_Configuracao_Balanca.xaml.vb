' Screen for editing the settings held by a Classe_Configuracoes_Balanca controller, which is the
' DataContext for its bindings, and for reading a test weight. On Loaded, a DirtyChecker starts
' watching Tela_Em_Si, and its DirtyChanged event enables B_Gravar only while there are unsaved
' changes. A save first checks the user's edit permission, then calls Gravar_Configuracoes and
' restarts the checker. Closing from the header asks before changes are discarded. F1, F2 and Esc
' open the help, save and close.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_DirtyChecker
Imports S9_Classes
Imports System.Windows.Automation.Peers
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Utilitarios_Dados

Public Class Tela_Configuracao_Balanca
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' Passed to Arquivos_Ajuda.Abrir_Ajuda when F1 is pressed.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Configuracao_Balanca
    Public Property Controlador As Classe_Configuracoes_Balanca
    ''' <summary>
    ''' Declared WithEvents so DirtyChanged is handled. It stays Nothing until Loaded runs, so
    ''' saving and the header's close handler assume Loaded has already run.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
#Region "Inicializar"
    Public Sub New()
        InitializeComponent()
        Controlador = New Classe_Configuracoes_Balanca()
        ' Every XAML binding resolves against the controller created on the line above.
        Me.DataContext = Controlador
    End Sub
#End Region

#Region "Ajuda"
    Dim _Ajuda_Elgin As Ajuda_Elgin
    Private Sub B_Ajuda_Elgin_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Elgin.MouseUp
        ' A new popup is created only when none exists or the last one is closed, so repeated
        ' clicks never stack copies.
        If _Ajuda_Elgin Is Nothing OrElse _Ajuda_Elgin.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Elgin = New Ajuda_Elgin
            _Ajuda_Elgin.Mostrar(Me, Me.B_Ajuda_Elgin)
        End If


    End Sub
#End Region

#Region "Botões Gravar"
    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells B_Gravar that the save failed.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            ' A false result for the Editar permission on "Configuracoes_Balanca" aborts before
            ' anything is written.
            If Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Configuracoes_Balanca",
                                                               Seguranca.Classe_Segurancas.Tipo_Funcao.Editar,
                                                               Me.B_Gravar, , True) = False Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            Controlador.Gravar_Configuracoes()
            ' Restarting makes the saved values the new baseline for later edits.
            _DChecker.Start()
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, , , , , , , Me.B_Gravar)
        End Try

    End Sub
#End Region

#Region "Testar Balança"
    Private Sub B_Testar_Click(sender As Object, e As RoutedEventArgs) Handles B_Testar.Click
        Dim Peso As Decimal
        ' Retries only when the inner exception is an ArithmeticException. Any other error is
        ' shown once and stops the loop. After ten such failures the last error is shown.
        Const Valor As Integer = 10
        For NumTentativas As Integer = 1 To Valor
            Try
                Peso = Controlador.Testar_Balanca()
                Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Peso na balança : " & Peso, , , , , , , Me.B_Testar)
                Exit For

            Catch ex As Exception
                If NumTentativas < Valor AndAlso ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is ArithmeticException Then
                    Continue For
                Else
                    Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, , , , , , , Me.B_Testar)
                    Exit For
                End If
            End Try
        Next
    End Sub
#End Region


#Region "Fechar - Keydown"
    Private Sub Tela_Configuracao_Balanca_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled up front, and Case Else clears the flag so other keys keep
        ' routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 saves only when there are changes, because only then is B_Gravar enabled. The
                ' focus move first takes focus off any field being edited.
                If Me.B_Gravar.IsEnabled = True Then
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar()
                End If

            Case Key.Escape
                ' Esc is ignored while Tela_Em_Si is disabled.
                If Me.Tela_Em_Si.IsEnabled = True Then
                    Me.Fechar()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub
#End Region

#Region "Loaded"
    Private Sub Tela_Configuracao_Balanca_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The static flag limits this setup to the first Loaded, because WPF raises Loaded again
        ' when the element is re-added to the tree.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True

#Region "Inicializar - Dirty Checker"
        _DChecker = New DirtyChecker With {
            .Container = Me.Tela_Em_Si
        }
        ' Started after the bindings are loaded, so the values shown at load are the clean state.
        _DChecker.Start()

#End Region

        ' Sends keyboard focus to the next focusable element inside the screen.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

#Region "Dirty_Checker"
    Private Sub _DChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub
#End Region

#Region "Cabecalho_Antes_Fechar"
    Private Sub Cabecalho_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' The close is cancelled when Confirma_Cancelar_Alteracoes returns False.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
    End Sub
#End Region
End Class
