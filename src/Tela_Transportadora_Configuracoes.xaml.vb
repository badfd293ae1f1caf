' WPF user control for editing a carrier's freight settings, with the whole screen bound to one
' Classe_Frete_Transportadora_Configuracoes controller. A DirtyChecker watches Tela_Em_Si from the
' first Loaded event on, and its dirty state switches B_Gravar on and off. Leaving discards the
' controller's edits and hides the screen, while saving writes synchronously, restarts the checker
' and logs the change.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes

Public Class Tela_Transportadora_Configuracoes
    Inherits UserControl

#Region "Inicialização"

    Dim WithEvents _DC As New DirtyChecker

    Private _Controlador_Configuracoes As Classe_Frete_Transportadora_Configuracoes
    ''' <summary>
    ''' Creates a controller on first read when none was given, so the DataContext set in the
    ''' constructor is never Nothing.
    ''' </summary>
    Public ReadOnly Property Controlador_Configuracoes() As Classe_Frete_Transportadora_Configuracoes
        Get
            If _Controlador_Configuracoes Is Nothing Then
                _Controlador_Configuracoes = New Classe_Frete_Transportadora_Configuracoes
            End If
            Return _Controlador_Configuracoes
        End Get
    End Property

    Public Sub New(Optional Controlador_Configuracoes As Classe_Frete_Transportadora_Configuracoes = Nothing)

        InitializeComponent()

        'Associar os controladores
        If Not Controlador_Configuracoes Is Nothing Then
            Me._Controlador_Configuracoes = Controlador_Configuracoes
        End If

        'Definir o contexto de dados de toda a tela com o controlador
        DataContext = Me.Controlador_Configuracoes

    End Sub

    Dim Carregou_Inicialmente As Boolean
    Private Sub Tela_Transportadora_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree, so the checker is
        ' attached and started only once.
        If Carregou_Inicialmente Then Exit Sub
        Carregou_Inicialmente = True

        _DC.Container = Tela_Em_Si
        _DC.Start()

    End Sub

#End Region

#Region "Atalhos de Teclado"

    Private Sub Tela_Transportadora_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                e.Handled = True
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Key.F2
                e.Handled = True
                ' Focus moves to the button before the save runs.
                If B_Gravar.IsEnabled Then B_Gravar.Focus() : B_Gravar.Gravar(False)
        End Select
    End Sub
#End Region

#Region "Botões"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Stops here when there are unsaved edits and the user declines to discard them.
        If Not _DC.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        'Cancelar Modificações
        Controlador_Configuracoes.Cancela_Alteracoes()
        ' Runs after Cancela_Alteracoes, so the notifications follow the reverted values.
        Controlador_Configuracoes.Envia_Propriedades_Alteradas()

        'Voltar
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Try

            'Não fica disparando alterações no DC
            _DC.Pausado = True

            'Grava no banco de dados
            Controlador_Configuracoes.Gravar_Lista_Sync()

            ' The checker is restarted only after the write succeeds.
            _DC.Start()

            'Gera o log
            Dim Str_Aux As String = "Alterou a configuração "
            S9_Classe_Dados.Util.Log.Log.Escrever(Util.Log.[Enum].Modulo.Cadastros_Estoque, Util.Log.[Enum].Telas.Banco, Util.Log.[Enum].Acao_INTERMEDIARIO.Alterar, Str_Aux)

        Catch ex As Exception

            'Volta a acompanhar as alterações no DC
            _DC.Pausado = False

            'Mostra mensagem
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Alerta, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

#Region "DirtyChecker"

    Private Sub _DC_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DC.DirtyChanged
        ' The save button is enabled exactly while the checker reports pending changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

End Class
