' Panel opened over the collection screen to confirm a protest. On load it clears the protest
' details and focuses the history field. The confirm button or F2 runs Protestar and then
' refreshes the accounts in collection before hiding the panel. The back button or Escape only
' hides it. Both ways out return focus to the parent's B_Avancar. The controller is always read
' through the parent passed to the constructor.
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class UC_Passo_Protesto

#Region "Variáveis"

    ' The collection screen (Tela_Cobranca_Manutencao) that opened this panel; its Controlador holds the accounts chosen.
    Private ReadOnly _Tela_Pai As Tela_Cobranca_Manutencao

#End Region

    Public Sub New(Tela_Cobranca As Tela_Cobranca_Manutencao)
        InitializeComponent()
        _Tela_Pai = Tela_Cobranca
    End Sub

    Private ReadOnly Property Controlador As Classe_Cobranca_Manutencao
        Get
            Return _Tela_Pai.Controlador
        End Get
    End Property

    Private Async Sub B_Confirmar_Protesto_Click() Handles B_Confirmar_Protesto.Click
        Try
            ' The refresh runs only after Protestar succeeds; a failure in either step leaves the
            ' panel open with a small dialog.
            Await Controlador.Detalhe_Passo_Protesto.Protestar()
            Await Controlador.Pesquisar_Contas_Em_Cobranca()
            Modulo_Animacoes.Ocultar_Tela(Me, CallBack:=Sub() _Tela_Pai.B_Avancar.Focus())
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, Botao_Fechar:=B_Confirmar_Protesto)
        End Try
    End Sub

    Private Sub B_Voltar_Protesto_Click() Handles B_Voltar_Protesto.Click
        Modulo_Animacoes.Ocultar_Tela(Me, CallBack:=Sub() _Tela_Pai.B_Avancar.Focus())
    End Sub

    Private Sub UC_Passo_Protesto_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Set first and cleared only for other keys, so F2 and Escape stay handled even when their
        ' button is disabled.
        e.Handled = True
        Select Case e.Key
            Case System.Windows.Input.Key.F2
                If B_Confirmar_Protesto.IsEnabled Then B_Confirmar_Protesto_Click()
            Case System.Windows.Input.Key.Escape
                If B_Voltar_Protesto.IsEnabled Then B_Voltar_Protesto_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Passo_Protesto_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Controlador.Detalhe_Passo_Protesto.Limpar_Dados()
        Descricao_Historico.Focus()
    End Sub

End Class
