' Edits a product's quantity price ranges through the parent screen's product controller, which
' also serves as the data context. Saving runs in the B_Gravar validation event: the range
' controller writes and reloads. A field validation error is mapped to its "De" or "Até" textbox
' and shown in a dialog, and focus returns to that box when the dialog closes. The dirty checker
' is started on load and again after each save, and it enables the save button only while there
' are changes. Leaving asks for confirmation if needed and then refreshes the calling range
' editor.
Imports S9_Funcoes
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Excecao
Imports S9_DirtyChecker

Public Class NewQuantityRangeControl

    ''' <summary>
    ''' Holds the field that failed validation; it is cleared at the start of each save attempt and
    ''' read when the error dialog closes.
    ''' </summary>
    Private _Objeto_Foco As Object
    Private _Tela_Pai As Tela_ProdServ
    ''' <summary>
    ''' Only this dialog raises the handler that restores focus; the dialog for unexpected errors is
    ''' a local with no handler, so it moves no focus.
    ''' </summary>
    Private WithEvents _Dlg_Erro_Gravar As Dialogo
    Private _UC_Faixa_Qtde As PriceRangeEditor
    Private WithEvents _DirtyChecker As New DirtyChecker

    Public Sub New(ByVal Tela_Pai As Tela_ProdServ, ByVal UC_Faixa_Qtde As PriceRangeEditor)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        _Tela_Pai = Tela_Pai
        _UC_Faixa_Qtde = UC_Faixa_Qtde
        Me.DataContext = _Tela_Pai.Controlador_Produtos
        ' Loads the ranges before the screen is shown, so the bindings start from stored data.
        _Tela_Pai.Controlador_Produtos.Controlador_Precos_Faixa_Qtde.Pesquisar(False)

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        _Objeto_Foco = Nothing

        Try

            Funcoes.Limpa_Mensagens_Erro(Me)

            ' The ranges are reloaded and the checker restarted only after a successful write, so
            ' the values just saved become the unchanged state.
            _Tela_Pai.Controlador_Produtos.Controlador_Precos_Faixa_Qtde.Gravar()
            _Tela_Pai.Controlador_Produtos.Controlador_Precos_Faixa_Qtde.Pesquisar(False)
            _DirtyChecker.Start()

            _Tela_Pai.Grava_Log("Alterou Faixa de preços por quantidade", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Edicao)

        Catch ex_validacao As Excecoes.Validacao.Campo_Incorreto

            ' Ocorreu_Erro tells the button that the save failed.
            e.Ocorreu_Erro = True

            ' The exception's field name picks the textbox; for example, "De 3" selects Qtde_De3.
            ' Names outside these twelve leave _Objeto_Foco as Nothing.
            If (ex_validacao.Nome_Campo = "Até 1") Then
                _Objeto_Foco = Qtde_Ate1
            End If

            If (ex_validacao.Nome_Campo = "Até 2") Then
                _Objeto_Foco = Qtde_Ate2
            End If

            If (ex_validacao.Nome_Campo = "Até 3") Then
                _Objeto_Foco = Qtde_Ate3
            End If

            If (ex_validacao.Nome_Campo = "Até 4") Then
                _Objeto_Foco = Qtde_Ate4
            End If

            If (ex_validacao.Nome_Campo = "Até 5") Then
                _Objeto_Foco = Qtde_Ate5
            End If

            If (ex_validacao.Nome_Campo = "Até 6") Then
                _Objeto_Foco = Qtde_Ate6
            End If

            If (ex_validacao.Nome_Campo = "De 1") Then
                _Objeto_Foco = Qtde_De1
            End If

            If (ex_validacao.Nome_Campo = "De 2") Then
                _Objeto_Foco = Qtde_De2
            End If

            If (ex_validacao.Nome_Campo = "De 3") Then
                _Objeto_Foco = Qtde_De3
            End If

            If (ex_validacao.Nome_Campo = "De 4") Then
                _Objeto_Foco = Qtde_De4
            End If

            If (ex_validacao.Nome_Campo = "De 5") Then
                _Objeto_Foco = Qtde_De5
            End If

            If (ex_validacao.Nome_Campo = "De 6") Then
                _Objeto_Foco = Qtde_De6
            End If

            _Dlg_Erro_Gravar = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex_validacao.Message)

        Catch ex As Exception

            e.Ocorreu_Erro = True

            Dim dialogo_aviso As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Erro ao gravar", ex.Message)

        End Try

    End Sub

    Private Sub _Dlg_Erro_Gravar_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dlg_Erro_Gravar.Dialogo_Concluido

        ' Both calls are made so the box gets logical focus as well as keyboard focus.
        CType(_Objeto_Foco, Control).Focus()
        Keyboard.Focus(CType(_Objeto_Foco, IInputElement))

        ' This is an exact type check: only a JaltaRioTextBoxNumerico gets the dialog text as its
        ' inline error message.
        If _Objeto_Foco.GetType() Is GetType(JaltaRioControls.JaltaRioTextBoxNumerico) Then
            CType(_Objeto_Foco, JaltaRioControls.JaltaRioTextBoxNumerico).Mensagem_Erro = Dialogo.Texto
        End If


    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not Me._DirtyChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return

        ' Leaves the register, whose range tab shows the ranges as they were last saved.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _UC_Faixa_Qtde.Atualizar_Faixas(), False, Nothing)

    End Sub

    Private Sub _DirtyChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DirtyChecker.DirtyChanged

        ' Save stays enabled exactly while the checker reports unsaved changes.
        B_Gravar.IsEnabled = e.Dirty

    End Sub

    Private Sub UC_ProdServ_Faixa_Quantidade_Nova_Faixa_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


        Select Case e.Key

            Case Key.F2

                e.Handled = True

                ' F2 saves through the same button path, so validation and error handling match a
                ' click.
                B_Gravar.Gravar(False)

            Case Key.Escape

                e.Handled = True

                ' Escape goes back only while the back button is enabled.
                If B_Voltar.IsEnabled Then

                    B_Voltar_Click()

                End If

        End Select

    End Sub

    Private Sub UC_ProdServ_Faixa_Quantidade_Nova_Faixa_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Tracking covers the whole Tela_Raiz container and starts only once the control is
        ' loaded.
        Me._DirtyChecker.Container = Me.Tela_Raiz
        Me._DirtyChecker.Start()

    End Sub

End Class
