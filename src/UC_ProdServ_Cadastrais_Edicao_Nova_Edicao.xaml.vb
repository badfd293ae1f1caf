''' <summary>
''' A WPF editing view that saves or starts a row through the parent screen's Controlador_Edicoes.
''' Saving is enabled only while the dirty checker reports unsaved changes. Validation exceptions
''' from Gravar_Linha are turned into an "Atenção" dialog that returns focus to the offending field.
''' Novo and leaving the view both ask before discarding edits. F2, F5 and Escape map to save, new
''' and back.
''' </summary>
Public Class ProductEditView

    ''' <summary>
    ''' The WithEvents declaration is what lets the DirtyChanged handler below drive B_Gravar.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    Private _Tela_Pai_Edicao As ProdServDialogScreen

    Public Sub New(ByRef Tela_Pai As ProdServDialogScreen)
        InitializeComponent()
        Me._Tela_Pai_Edicao = Tela_Pai
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me, Me._Tela_Pai_Edicao.Tela_Raiz, Me._Tela_Pai_Edicao.Tela_Em_Si, True, 200, 0, True, Sub() Codigo.Focus(), Nothing, True, Nothing)
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button follows the checker's dirty flag, so it stays disabled until a tracked
        ' field changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' A False result means the user chose to keep the unsaved edits, so the view stays open.
        If Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub
        ' Disabling first stops further input from reaching this view while the parent removes it.
        Me.IsEnabled = False
        Me._Tela_Pai_Edicao.Remove_Tela_Cadastrais_Edicao_Nova_Edicao()
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        Me.Novo()
    End Sub

    Private Sub UC_ProdServ_Cadastrais_Edicao_Nova_Edicao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' WPF can raise Loaded again each time the control re-enters the visual tree, so the
        ' static flag limits the checker setup to the first load.
        Static carregada As Boolean = False
        If carregada = True Then Exit Sub
        carregada = True
        '---------------------------------------
        Me._DChecker.Container = Me.Grid_Conteudo
        Me._DChecker.Start()
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim msg As String = ""
        Dim Foco As Object = Me.B_Gravar
        Try
            S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
            '@#Gravar()#@
            '---------------------------------------------
            Me._Tela_Pai_Edicao.Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Gravar_Linha()
            '---------------------------------------------
            '#@Gravar()#@
            Me._DChecker.Start()
            ' On success, Exit Sub skips the error dialog at the end.
            Me.B_Novo.Focus()
            Exit Sub
        Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Ja_Esta_na_Lista
            e.Ocorreu_Erro = True
            msg = ex.Message
            ' A duplicate value reported for "Edição" moves focus to Codigo, and the message
            ' appears only in the dialog.
            If ex.Nome_Campo = "Edição" Then Foco = Me.Codigo
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            msg = ex.Message
            Select Case ex.Nome_Campo
                Case "Código"
                    Foco = Me.Codigo
                Case "Nome"
                    Foco = Me.Nome
            End Select
            ' Foco is an Object, so this call is late-bound. If Nome_Campo matches neither case,
            ' the message is set on B_Gravar.
            Foco.Mensagem_Erro = msg
        Catch ex As Exception
            e.Ocorreu_Erro = True
            msg = ex.Message
        End Try
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Médio, Nothing, CType(Foco, System.Windows.UIElement), Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
    End Sub

    Private Sub UC_ProdServ_Cadastrais_Edicao_Nova_Edicao_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' The key is marked handled up front and released in Case Else, so only F2, F5 and Escape
        ' are consumed.
        e.Handled = True
        Select Case e.Key
            Case System.Windows.Input.Key.F2
                If Me.B_Gravar.IsEnabled = True Then
                    ' F2 respects the button's enabled state, so nothing is saved without pending
                    ' changes.
                    Me.B_Gravar.Gravar(False)
                End If
            Case System.Windows.Input.Key.F5
                Me.B_Novo_Click()
            Case System.Windows.Input.Key.Escape
                Me.B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Public Sub Novo()
        If Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub
        Me.Codigo.IsEnabled = True
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
        Me.B_Gravar.Ocultar_Gravado()
        ' The checker is paused so that Nova_Linha filling the fields is not counted as a user
        ' edit. Start then takes the new values as the clean state.
        Me._DChecker.Pausado = True
        '@#Nova()#@
        '---------------------------------------------------------------------------
        Me._Tela_Pai_Edicao.Tela_Pai.Controlador_Produtos.Controlador_Edicoes.Nova_Linha()
        '---------------------------------------------------------------------------
        '#@Nova()#@
        Me._DChecker.Pausado = False
        Me.Codigo.Focus()
        Me._DChecker.Start()
    End Sub
End Class
