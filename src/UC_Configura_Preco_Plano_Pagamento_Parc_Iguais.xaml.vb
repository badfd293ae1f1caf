Imports System.Windows.Input
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Public Class UC_Configura_Preco_Plano_Pagamento_Parc_Iguais

    Public Property Tela_Pai As Tela_Configura_Preco

    Private _Espera_Circular As Espera_Circular
    Private _DChecker As DirtyChecker
    Private WithEvents _Controlador_Divisao As Classe_Configuracoes_Tabelas_Divisao

    Private _ajudaPrimeiraParcPopup As Ajuda_Primeira_Parc_Precos

    Public Sub New(ByVal Tela_Pai As Tela_Configura_Preco)
        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização depois da InitializeComponent().
        _Tela_Pai = Tela_Pai

        _Controlador_Divisao = Tela_Pai.Controlador.Controlador_Configura_Tabela_Divisao
        _Controlador_Divisao.Limpar_Dados_Parcelas_Iguais()
        ' The fields edit the model installment (Linha) the equal installments are made from.
        Me.DataContext = _Controlador_Divisao

        _DChecker = New DirtyChecker

        _DChecker.Container = Me
        _DChecker.Start()
    End Sub
    Private Sub B_Ajuda_Primeira_Parc_MouseUp() Handles B_Ajuda_Primeira_Parc.MouseUp

        ' A new popup is built only when none exists or the last one was closed, so repeated
        ' clicks don't stack popups.
        If _ajudaPrimeiraParcPopup Is Nothing OrElse _ajudaPrimeiraParcPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaPrimeiraParcPopup = New Ajuda_Primeira_Parc_Precos
            Call _ajudaPrimeiraParcPopup.Mostrar(Me,
                             Me.B_Ajuda_Primeira_Parc,
                             Nothing)
        End If
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        Tela_Pai.Fechar_Tela_Configurar_Preço()

    End Sub
    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Async_Gravar_Click()
    End Sub
    ''' <summary>
    ''' Async Sub, so the save runs off the UI thread and the screen closes only after it finishes;
    ''' an exception from the save is not returned to the caller.
    ''' </summary>
    Private Async Sub Async_Gravar_Click()

        'Chamando a rotina da classe
        ' The list is changed on this screen's Dispatcher, as the page's grid shows it; a refused model is told and
        ' the entry stays open.
        _Controlador_Divisao.Linha.Ordem_Configuracao_Tabela = Tela_Pai.Controlador.Linha.Ordem
        Dim Erro As Exception = Nothing
        Try
            Await Task.Run(Sub() _Controlador_Divisao.Adiciona_Parcelas_Iguais(Me.Dispatcher))
        Catch ex As Exception
            Erro = ex
        End Try
        If Erro IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Erro.Message, , , , , , , Dividir_Parc)
            Exit Sub
        End If

        ' The new plan is something to save with the table.
        Tela_Pai.B_Gravar.IsEnabled = True

        'Fecha a tela
        Call Tela_Pai.Fechar_Tela_Configurar_Preço()

    End Sub
    Private Sub Tipo_Intervalo_Primeira_SelectionChanged() Handles Tipo_Intervalo_Primeira.SelectionChanged
        'Trava ou destrava campo de intervalo prim dependendo da escolha 
        If Tipo_Intervalo_Primeira.SelectedValue IsNot Nothing Then
            ' Only day or month intervals take a count; any other choice, such as quinzenas, locks
            ' the first-installment interval field.
            If Tipo_Intervalo_Primeira.SelectedValue = "M" Or Tipo_Intervalo_Primeira.SelectedValue = "D" Then
                Primeira_Parc_Intevalo.IsEnabled = True
            Else
                Primeira_Parc_Intevalo.IsEnabled = False
            End If
        End If
    End Sub
    Private Sub UC_Configura_Preco_Plano_Pagamento_Parc_Iguais_KeyDown(ByVal sender As Object, ByVal e As Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset in Case Else, so only F2 and Escape are consumed and
        ' every other key keeps routing.
        e.Handled = True
        Select Case e.Key

            Case Key.F2
                'Salva

                Me.B_Gravar_Click()

            Case Key.Escape
                'Cancela
                Call Me.B_Voltar_Click()

            Case Else
                e.Handled = False
        End Select

    End Sub
    Private Sub UC_Configura_Preco_Plano_Pagamento_Parc_Iguais_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Me.Dividir_Parc.Focus()

    End Sub
End Class
