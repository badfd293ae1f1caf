Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes

''' <summary>
''' The settings screen of the bank accounts register, opened from its options menu: the range of codes the
''' register proposes (Corporate edition). Voltar leaves it through Tela_Pai.Remove_Tela_Configuracao.
''' </summary>
Public Class Tela_Contas_Bancarias_Configuracoes
    Inherits UserControl

    Dim WithEvents _DC As New DirtyChecker

    Public Property Tela_Pai As Tela_Contas_Bancarias

    Public ReadOnly Property Controlador_Configuracoes As New Classe_Contas_Bancarias_Configuracoes

    Public Sub New()
        InitializeComponent()
        DataContext = Controlador_Configuracoes
    End Sub

    Dim Carregou_Inicialmente As Boolean
    Private Sub Tela_Contas_Bancarias_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Carregou_Inicialmente Then Exit Sub
        Carregou_Inicialmente = True

        ' The code range is a setting of the Corporate edition.
        If Not Ambiente.Seguranca.Habilita_Corporate Then Grid_Faixa.Visibility = Visibility.Collapsed

        _DC.Container = Tela_Em_Si
        _DC.Start()
    End Sub

    Private Sub Tela_Contas_Bancarias_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                e.Handled = True
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Key.F2
                e.Handled = True
                If B_Gravar.IsEnabled Then B_Gravar.Focus() : B_Gravar.Gravar(False)
        End Select
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not _DC.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        Controlador_Configuracoes.Cancela_Alteracoes()
        Controlador_Configuracoes.Envia_Propriedades_Alteradas()
        Tela_Pai.Remove_Tela_Configuracao()
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            If Controlador_Configuracoes.Faixa_Fim > 0 AndAlso Controlador_Configuracoes.Faixa_Fim < Controlador_Configuracoes.Faixa_Inicio Then
                Throw New Exception("O fim da faixa de códigos não pode ser menor que o início.")
            End If
            _DC.Pausado = True
            Controlador_Configuracoes.Gravar_Lista_Sync()
            _DC.Start()
        Catch ex As Exception
            _DC.Pausado = False
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Alerta, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub _DC_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DC.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

End Class
