' A WPF user control for editing the fiscal observation of the movement's current line
' (Controlador_Movimento.Linha). On its first load it stores the original text and starts a
' DirtyChecker over Grid_Conteudo. The checker enables B_Gravar whenever the content becomes
' dirty. An empty observation that was never edited is pre-filled from the operation's
' observations. Saving goes through Controlador_Movimento and restarts the checker. Leaving asks
' for confirmation if there are unsaved changes, restores the original text, animates the control
' out and raises Fechou_Tela.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_DirtyChecker

Public Class UC_Movimento_Obs_Fiscais
#Region "Variáveis"
    Private WithEvents _DChecker As DirtyChecker
    Private _Observacao_Original As String
#End Region

#Region "Eventos"
    Public Event Fechou_Tela()
#End Region

#Region "Propriedades"
    Private Controlador_Movimento As Classe_Movimento
#End Region

#Region "Método construtor"
    Public Sub New(ByVal Controlador_Movimento As Classe_Movimento)

        ' Esta chamada é exigida pelo designer.

        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        Me.Controlador_Movimento = Controlador_Movimento

    End Sub
#End Region

#Region "Dirty Checker"
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "KeyDown"
    Private Sub UC_Movimento_Obs_Fiscais_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and released only for unlisted keys, so F2, F5 and
        ' Escape are swallowed even when their button is disabled.
        e.Handled = True

        Select Case e.Key

            Case Key.F2 'Gravar
                If B_Gravar.IsEnabled Then B_Gravar.Gravar(False)

            Case Key.F5 'Limpar
                If B_Limpar.IsEnabled Then B_Limpar_Click()

            Case Key.Escape 'Voltar
                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else
                e.Handled = False
        End Select

    End Sub
#End Region

#Region "Loaded"
    Private Sub UC_Movimento_Obs_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The static flag limits setup to the first Loaded event, since WPF can raise Loaded again
        ' when the control re-enters the visual tree.
        Static Controle_Loaded As Boolean
        If Controle_Loaded Then Exit Sub
        Controle_Loaded = True

        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Conteudo
        _DChecker.Start()

        ' This is captured before the pre-fill below, so backing out restores the line's own value
        ' rather than the operation's text.
        _Observacao_Original = Controlador_Movimento.Linha.Observacao_Fiscal

        'Recupera a observação da operação
        If String.IsNullOrWhiteSpace(Controlador_Movimento.Linha.Observacao_Fiscal) AndAlso
           Not Controlador_Movimento.Linha.Observacao_Fiscal_Alterado Then
            Controlador_Movimento.Linha.Observacao_Fiscal = Controlador_Movimento.Controlador_Operacoes.Linha.Observacoes
        End If

        Textbox_Texto.Focus()
        Textbox_Texto.SelectionLength = 0
    End Sub
#End Region

#Region "B_Voltar"
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        'Não deixar voltar se houver alguma alteração não gravada
        Dim mudou = _DChecker.IsDirty
        ' If the user declines, the method exits before the line is touched or the screen hides.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        If mudou Then
            'Desfazer alterações
            Controlador_Movimento.Linha.Observacao_Fiscal = _Observacao_Original
        End If

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
                                      Sub()
                                          ' Fechou_Tela is raised from the callback handed to
                                          ' Ocultar_Tela, not directly from this method.
                                          RaiseEvent Fechou_Tela()
                                      End Sub,
                                      False, Nothing)
    End Sub
#End Region

#Region "B_Gravar"
    Private Sub B_Gravar_Valida_Gravacao() Handles B_Gravar.Valida_Gravacao

        B_Voltar.Focus()

        ' Updating the original here means a later Voltar restores the saved text, not the text
        ' from before the screen opened.
        _Observacao_Original = Textbox_Texto.Text

        'Só se não for o lançamento sem numeração de ordem
        If Controlador_Movimento.Linha.Ordem <> 0 Then
            Controlador_Movimento.Gravar_Observacoes_Fiscais()

            'Se o usuário apagar a observação, marca a observação como alterada
            If Textbox_Texto.Text = "" Then
                ' Flagging an emptied observation as altered stops the Loaded pre-fill from
                ' bringing back the operation's observations.
                Controlador_Movimento.Linha.Observacao_Fiscal_Alterado = True
            End If
        End If

        'Reseta o DirtyChecker
        _DChecker.Start()
    End Sub
#End Region

#Region "B_Ajuda_Observacoes_Fiscais"
    Private Sub B_Ajuda_Observacoes_Fiscais_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Observacoes_Fiscais.MouseUp
        ' The static instance lives across clicks. A new popup is created and shown only when the
        ' previous one is closed, so repeated clicks never stack duplicates.
        Static Ajuda_Observacoes_Fiscais As New Ajuda_Observacoes_Fiscais
        If Ajuda_Observacoes_Fiscais Is Nothing OrElse
           Ajuda_Observacoes_Fiscais.Situacao = JaltaRioPopup_Situacao.Fechada Then

            Ajuda_Observacoes_Fiscais = New Ajuda_Observacoes_Fiscais
            Ajuda_Observacoes_Fiscais.Mostrar(Me, B_Ajuda_Observacoes_Fiscais, Nothing)
        End If
    End Sub

#End Region

#Region "B_Limpar"
    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        _DChecker.Forcar_Carregar(True)
        If Controlador_Movimento.Linha.Ordem <> 0 Then
            ' This sets the same flag as saving an empty text, so clearing is not undone by the
            ' pre-fill on the next load.
            Controlador_Movimento.Linha.Observacao_Fiscal_Alterado = True
        End If

        Textbox_Texto.Text = ""
        Textbox_Texto.Focus()
    End Sub
#End Region

End Class
