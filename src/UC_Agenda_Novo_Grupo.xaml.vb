' Edit panel for a new agenda group, shown inside a Tela_Agenda parent that it asks to close
' itself through Remove_Novo_Grupo. A DirtyChecker watches the controls under Tela_Raiz. Its
' DirtyChanged event decides whether Gravar is enabled, and Voltar consults it before discarding
' edits. F2 and Escape route to the same two button handlers, and the help icon opens a popup.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados.Contexto
Imports S9_Utilitarios_Dados.LINQ


Public Class UC_Agenda_Novo_Grupo

    ' ********************************************
    '   Variáveis
    ' ********************************************
    Public WithEvents DChecker As S9_DirtyChecker.DirtyChecker

    ''' <summary>
    ''' Parent screen that owns this panel; every exit path calls its Remove_Novo_Grupo, passing
    ''' True only from Gravar and False otherwise.
    ''' </summary>
    Private _Tela_Pai As Tela_Agenda
    Private _Tela_Espera As S9_Funcoes.Espera_Circular

    ' ********************************************
    '   Construtor
    ' ********************************************
    Public Sub New(ByRef Tela_Pai As Tela_Agenda)

        ' Inicializa os componentes visuais do Contato
        Me.InitializeComponent()

        ' Controle da tela pai
        _Tela_Pai = Tela_Pai

        ' Inicializa o DirtyChecker
        DChecker = New S9_DirtyChecker.DirtyChecker
        ' The container is set before Start so the checker knows which controls under Tela_Raiz to
        ' watch.
        DChecker.Container = Tela_Raiz
        DChecker.Start()

    End Sub

    ''' <summary>
    ''' When edits are pending the panel is not closed here; closing waits for
    ''' Confirmacao_Nao_Gravadas to run after the dialog is answered.
    ''' </summary>
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        ' Verifica se o conteúdo foi alterado e se o usuário deseja descartar as alterações
        If DChecker.Verifica_DirtyCheck(False).Dirty Then

            Dim Dlg = New S9_Funcoes.Dialogo(Tela_Raiz,
                                             Tela_Em_Si,
                                             "Atenção",
                                             "Existem alterações não gravadas. Deseja sair assim mesmo?",
                                             {"Sim",
                                              "Não"},
                                             {"Estilo_Botao_Busca",
                                              "Estilo_Botao_Apagar"},
                                             False,
                                             "Sim",
                                             S9_Funcoes.Tamanhos_Dialogo_Modal.Media,
                                             Nothing,
                                             Nothing,
                                             False,
                                             "",
                                             True,
                                             False)

            ' Responde ao click no Dialogo
            AddHandler Dlg.Dialogo_Concluido, AddressOf Confirmacao_Nao_Gravadas

        Else

            ' Desativo o controle
            Me.IsEnabled = False

            ' Removo
            _Tela_Pai.Remove_Novo_Grupo(False)

        End If

    End Sub

    ''' <summary>
    ''' Any answer other than "Não" counts as confirmation, so "Sim" (the dialog's default button)
    ''' discards the edits and closes the panel with False.
    ''' </summary>
    Private Sub Confirmacao_Nao_Gravadas(Dlg As S9_Funcoes.Dialogo,
                                         e As S9_Funcoes.Dialogo_Concluido_EventArgs)

        ' Se não clicou no Não, removo
        If Dlg.Botao_Selecionado <> "Não" Then

            ' Removo
            _Tela_Pai.Remove_Novo_Grupo(False)

        End If

    End Sub

    ''' <summary>
    ''' Gravar is enabled only while the checker reports changes, so an untouched form cannot be
    ''' saved.
    ''' </summary>
    Private Sub DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged

        ' Habilita ou desabilita o botao Gravar baseado no estado do Dirty
        B_Gravar.IsEnabled = e.Dirty

    End Sub

    ''' <summary>
    ''' Disabling first stops a second click or a repeated F2 from calling Remove_Novo_Grupo(True)
    ''' twice.
    ''' </summary>
    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        ' Desabilito o botao para não permitir defeito
        B_Gravar.IsEnabled = False

        ' Removo
        _Tela_Pai.Remove_Novo_Grupo(True)

    End Sub

    Private Sub Agenda_Novo_Contato_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Processa botões
        If e.Key = Key.F2 Then
            ' The key is marked handled even when Gravar is disabled, so F2 does not travel
            ' further from this panel.
            e.Handled = True
            If B_Gravar.IsEnabled Then
                B_Gravar.Focus()
                ' Calls the click handler directly with a fresh RoutedEventArgs, so keyboard and
                ' mouse share the same save path.
                B_Gravar_Click(sender, New RoutedEventArgs)
            End If
        End If
        If e.Key = Key.Escape Then
            ' Escape follows the Voltar path, including the unsaved-changes dialog when the
            ' checker is dirty.
            e.Handled = True
            If B_Voltar.IsEnabled Then
                B_Voltar.Focus()
                B_Voltar_Click(sender, New RoutedEventArgs)
            End If
        End If

    End Sub

    Private Sub B_Ajuda_Novo_Grupo_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Novo_Grupo.MouseUp

        ' Exibe popup
        Dim UC_Popup = New Ajuda_Novo_Grupo_Agenda
        ' A new popup is created on each mouse-up; Mostrar receives this panel and the help icon
        ' that was clicked.
        UC_Popup.Mostrar(Me, B_Ajuda_Novo_Grupo)

    End Sub

End Class
