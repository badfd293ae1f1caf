' Code-behind for a WPF screen that moves selected employees between an ungrouped list and a
' group, then saves the group. All data work goes through one lazily created controller, which the
' Loaded handler sets as the DataContext. A dirty checker watches the screen and enables the save
' button only while there are unsaved changes; it is restarted after each successful save. Leaving
' the screen or starting a new record first asks the checker to confirm discarding changes.
' Validation exceptions from saving are turned into field error messages and dialogs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

Public Class Tela_Compromissos_Agrupamento

    'Controlador que será utilizado pela Tela.
    Private _Controlador As Classe_Compromissos_Agrupamento
    Public ReadOnly Property Controlador As Classe_Compromissos_Agrupamento
        Get
            ' The controller is created on first access, so the DataContext and every handler
            ' share the same instance.
            If _Controlador Is Nothing Then _Controlador = New Classe_Compromissos_Agrupamento
            Return _Controlador
        End Get
    End Property

    'Dirty Checker.
    Private WithEvents _DC As New DirtyChecker


    Private Sub Tela_Compromissos_Agrupamento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF can raise Loaded more than once, for example when the element is re-added to the
        ' visual tree. This static flag makes the setup run only the first time.
        Static jaExecutado As Boolean = False
        If jaExecutado Then Exit Sub
        jaExecutado = True

        'Seta a tela para o Controlador.
        Me.DataContext = Controlador

        'Inicializa o dirty Checker.
        _DC.Container = Tela_Em_Si
        ' The checker starts after the DataContext is set, so its starting state already includes
        ' the bound controller.
        _DC.Start()

        'Seta o foco inicial.
        Text_Nome_Agrupamento.Focus()

    End Sub

#Region "[EVENTOS BOTÕES CABEÇALHO]"

    '********************************************************************************
    '*** EVENTOS DOS BOTÕES DE FUNÇÃO DO CABEÇALHO
    '********************************************************************************


    Public Event Concluiu_Agrupamento()
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Dim cancelar As Boolean
        ' The screen closes only when this call returns True; otherwise the handler exits and the
        ' screen stays open.
        cancelar = _DC.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        If cancelar = False Then Exit Sub

        'Marca o processo como concluído para que uma ação seja realizada.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Concluiu_Agrupamento(), False, Nothing)

    End Sub

#End Region

#Region "[FUNCIONÁRIO]"

    Private Sub B_Adicionar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Funcionario.Click

        ' Adding with nothing selected shows a dialog next to the add button instead of calling
        ' the controller.
        If ListBox_Sem_Agrupamento.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um funcionário para adicionar.",, elemento_posicionar_dialogo:=B_Adicionar_Funcionario)
            Exit Sub
        End If

        'Adiciona os Funcionarios na Lista de Trabalho.
        _DC.Forcar_Carregar(True)
        Controlador.Adicionar_Funcionarios_Lista(ListBox_Sem_Agrupamento.SelectedItems)

    End Sub
    Private Sub ListBox_Sem_Agrupamento_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListBox_Sem_Agrupamento.MouseDoubleClick
        _DC.Forcar_Carregar(True)
        ' A double-click adds the current selection like the add button but has no empty-selection
        ' check.
        Controlador.Adicionar_Funcionarios_Lista(ListBox_Sem_Agrupamento.SelectedItems)
    End Sub

    Private Sub B_Remover_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Funcionario.Click

        If ListBox_Com_Agrupamento.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um funcionário para remover.",, elemento_posicionar_dialogo:=B_Remover_Funcionario)
            Exit Sub
        End If

        'Remove os Funcionarios da Lista de Trabalho.
        _DC.Forcar_Carregar(True)
        Controlador.Remover_Funcionarios_Lista(ListBox_Com_Agrupamento.SelectedItems)

        'Após remover, força o focus para o botão adicionar
        'caso a lista tenha ficado sem itens.
        If Controlador.Controlador_Funcionarios_Agrupamento.Lista.Count = 0 Then B_Adicionar_Funcionario.Focus()

    End Sub

#End Region

#Region "[BOTÕES DE GRAVAÇÃO]"

    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells the save button that saving failed. Each error is shown in a
    ''' dialog placed next to the control that best relates to it.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            Controlador.Gravar_Agrupamento()
            ' The checker restarts only after Gravar_Agrupamento returns without an exception; if
            ' it throws, the checker keeps its current state.
            _DC.Start()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim controle As Control
            e.Ocorreu_Erro = True
            ' A blank "Nome" marks the name text box with the error; a blank "Funcionários" points
            ' the dialog at the add button.
            Select Case ex.Nome_Campo
                Case "Nome"
                    Text_Nome_Agrupamento.Mensagem_Erro = ex.Message
                    controle = Text_Nome_Agrupamento
                Case "Funcionários"
                    controle = B_Adicionar_Funcionario
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,, elemento_posicionar_dialogo:=controle)
        Catch ex As Excecoes.Validacao.Mensagem
            ' caso a mensagem tenha sido usada para confirmar o cadastro já existente,
            ' não realiza exception
            If e.Identificador = "Cadastro_Repetido" Then Exit Sub
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,, elemento_posicionar_dialogo:=B_Gravar)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,, elemento_posicionar_dialogo:=B_Gravar)
        End Try
    End Sub

#End Region

#Region "[FUNÇÕES DE BOTÕES]"

    Private Sub B_Novo_Click() Handles B_Novo.Click
        Dim cancelar As Boolean
        cancelar = _DC.Confirma_Cancelar_Alteracoes(B_Novo, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        If cancelar = False Then Exit Sub
        ' A new record is started only after the same unsaved-changes confirmation used when
        ' leaving.
        Controlador.Nova_Linha()
    End Sub

#End Region

#Region "[TECLAS DE FUNÇÃO]"

    Private Sub Tela_Compromissos_Agrupamento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F2
                ' Each shortcut first checks IsEnabled, so F2 does nothing while there are no
                ' unsaved changes.
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    'Chama a funcao de click do botao de gravar
                    B_Gravar.Gravar(False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then B_Novo_Click()
            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()
        End Select
    End Sub

#End Region

#Region "[DIRTY CHECKER]"

    Private Sub _DC_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DC.DirtyChanged
        ' The save button's enabled state follows the dirty flag exactly.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

End Class
