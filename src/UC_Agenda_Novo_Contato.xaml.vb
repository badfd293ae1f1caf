' A WPF user control for entering or editing one contact of the agenda record shown by the parent
' Tela_Agenda. A DirtyChecker watches Tela_Raiz_Agenda_Contato and enables the save button only
' while there are changes. Saving goes through the parent's Controlador_Contatos, with a wait
' spinner shown until the save ends. Back and New ask before discarding unsaved changes, and F2,
' Escape and F5 call the same paths as the buttons.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes.Funcoes
Imports S9_Recursos
Imports S9_DirtyChecker
Imports JaltaRioControls
Imports S9_Funcoes
Imports System.Windows.Controls

Public Class UC_Agenda_Novo_Contato
    Public WithEvents DChecker As DirtyChecker
    Private _Tela_Pai As Tela_Agenda
    Private _Tela_Espera As Espera_Circular

    Public Sub New(ByRef Tela_Pai As Tela_Agenda)
        InitializeComponent()
        _Tela_Pai = Tela_Pai

        DChecker = New DirtyChecker

        ' Container is set before Start so that tracking covers this control's root panel.
        DChecker.Container = Tela_Raiz_Agenda_Contato
        DChecker.Start()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar_Agenda_Contato.Click
        If DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Agenda_Contato, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            ' The control is disabled before the parent removes it, so no more input reaches it.
            Me.IsEnabled = False
            _Tela_Pai.Remove_Novo_Contato()
        End If
    End Sub

    ''' <summary>
    ''' Removes this control from the parent unless the dialog's selected button is "Não".
    ''' </summary>
    Private Sub Confirmacao_Nao_Gravadas(Dlg As Dialogo, e As Dialogo_Concluido_EventArgs)
        If Not Dlg.Botao_Selecionado = "Não" Then
            _Tela_Pai.Remove_Novo_Contato()
        End If
    End Sub

    Private Sub DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles DChecker.DirtyChanged
        ' Keeps the save button's enabled state equal to the dirty state.
        B_Gravar_Agenda_Contato.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Gravando_Exibido(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_Agenda_Contato.Valida_Gravacao

        'Tem que mudar um focado no campo que tiver dando erro
        Dim Campo_Erro As Control

        ' The error dialog focuses the save button, except when the blank required field is
        ' "Nome".
        Campo_Erro = B_Gravar_Agenda_Contato

        B_Gravar_Agenda_Contato.IsEnabled = False
        _Tela_Espera = New Espera_Circular
        Tela_Raiz_Agenda_Contato.Children.Add(_Tela_Espera)
        Dim Eh_Novo_Reg As Boolean

        Try
            Eh_Novo_Reg = _Tela_Pai.Controlador_Agenda.Controlador_Contatos.Linha.Ordem = 0
            _Tela_Pai.Controlador_Agenda.Controlador_Contatos.Gravar_Linha()
            ' Reloads the contact list for the parent agenda row's Ordem, then raises a property
            ' change so the other-phones button state is read again.
            _Tela_Pai.Controlador_Agenda.Controlador_Contatos.Pesquisar(_Tela_Pai.Controlador_Agenda.Linha.Ordem)
            _Tela_Pai.Controlador_Agenda.Envia_Propriedade_Alterada("Habilita_Botao_Telefones_Outros")

            B_Novo_Agenda_Contato.Focus()

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Tela_Raiz_Agenda_Contato.Children.Remove(_Tela_Espera)
            _Tela_Espera = Nothing
            If ex.Nome_Campo = "Nome" Then
                Campo_Erro = Nome_Agenda_Contato
                Nome_Agenda_Contato.Mensagem_Erro = ex.Message
            End If

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Campo_Erro, Nothing, "", TextAlignment.Center, False, True, False)
            B_Gravar_Agenda_Contato.IsEnabled = True
            Exit Sub
        Catch ex As Exception
            Tela_Raiz_Agenda_Contato.Children.Remove(_Tela_Espera)
            _Tela_Espera = Nothing
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Campo_Erro, Nothing, "", TextAlignment.Center, False, True, False)
            B_Gravar_Agenda_Contato.IsEnabled = True
            Exit Sub
        End Try

        Tela_Raiz_Agenda_Contato.Children.Remove(_Tela_Espera)
        _Tela_Espera = Nothing

        ' Restarting the checker after a successful save resets tracking to the saved values.
        DChecker.Start()
    End Sub

    Private Sub Agenda_Novo_Contato_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set first and cleared in the Else branch, so other keys still reach other
        ' handlers.
        e.Handled = True
        If e.Key = Key.F2 Then
            B_Gravar_Agenda_Contato.Focus()
            B_Gravar_Agenda_Contato.Gravar(False)
        ElseIf e.Key = Key.Escape Then
            ' Escape calls the handler directly, so it checks IsEnabled itself.
            If B_Voltar_Agenda_Contato.IsEnabled Then
                B_Voltar_Agenda_Contato.Focus()
                B_Voltar_Click()
            End If
        ElseIf e.Key = Key.F5 Then
            B_Novo_Agenda_Contato.Focus()
            B_Novo_Click()
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo_Agenda_Contato.Click
        If DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Agenda_Contato, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Limpa_Mensagens_Erro(Me)
            ' Tracking is paused while Nova_Linha loads a new row for the current agenda Ordem. It
            ' is then restarted, so the new row is not counted as a user change.
            DChecker.Pausado = True
            _Tela_Pai.Controlador_Agenda.Controlador_Contatos.Nova_Linha(_Tela_Pai.Controlador_Agenda.Linha.Ordem)
            DChecker.Start()
            'Controle de foco
            Nome_Agenda_Contato.Focus()
        End If
    End Sub

End Class
