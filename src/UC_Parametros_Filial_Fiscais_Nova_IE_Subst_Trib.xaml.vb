' A WPF user control for adding or editing one state tax registration entry with its UF,
' registration number and prior ICMS substitute balance, owned by a parent parameters screen. A
' DirtyChecker watching the main grid enables the save button only while there are unsaved
' changes. The checker is restarted after each save, each new entry and each successful UF lookup.
' Keyboard shortcuts call the same handlers as the buttons. Saving goes through the parent's
' controller, reloads the entries for the parent row and writes an insert or update log entry.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_DirtyChecker

Public Class UC_Parametros_Filial_Fiscais_Nova_IE_Subst_Trib
    ''' <summary>
    ''' Every handler reaches the controller through this parent, so it must be assigned before the
    ''' control receives input.
    ''' </summary>
    Public Property Tela_Pai As Tela_Parametros_Filial

    ''' <summary>
    ''' Declared WithEvents so the DirtyChanged handler below can be attached with Handles.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    Public Sub New()

        InitializeComponent()

        ' Created after InitializeComponent because the grid it watches must already exist.
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Tela_Em_Si_Nova_IE_Subst_Trib
        _DChecker.Start()

    End Sub

    Private Sub UC_Parametros_Filial_Fiscais_Nova_IE_Subst_Trib_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front, and Case Else clears it again so unlisted keys keep routing
        ' normally.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Adicionar_Nova_IE_Subst_Trib.IsEnabled Then
                    ' Focus moves to the button before saving, so a field that updates its binding
                    ' on focus loss pushes its value first.
                    B_Adicionar_Nova_IE_Subst_Trib.Focus()
                    B_Adicionar_Nova_IE_Subst_Trib.Gravar(False)
                End If
            Case Key.F5
                If B_Novo_Nova_IE_Subst_Trib.IsEnabled = True Then
                    B_Novo_Nova_IE_Subst_Trib_Click()
                End If
            Case Key.Escape
                If B_Voltar_Nova_IE_Subst_Trib.IsEnabled = True Then
                    B_Voltar_Nova_IE_Subst_Trib_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub B_Adicionar_Nova_IE_Subst_Trib_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Adicionar_Nova_IE_Subst_Trib.Valida_Gravacao

        Dim Controle_Foco As Control = B_Adicionar_Nova_IE_Subst_Trib

        Dim Msg_Erro As String = ""
        Try
            ' Captured before Gravar_Linha and the reload can change the row, an Ordem of 0 here
            ' selects the Inserir log type over Alterar.
            Dim Foi_Novo As Boolean = Tela_Pai.Controlador.Controlador_IE_Substituto.Linha.Ordem = 0
            Tela_Pai.Controlador.Controlador_IE_Substituto.Gravar_Linha()
            ' Reloads the entries using the parent row's Ordem, not this entry's.
            Tela_Pai.Controlador.Controlador_IE_Substituto.Pesquisar(Tela_Pai.Controlador.Linha.Ordem)

            ' Restarted once the save succeeds, so the save button turns off until the next edit.
            _DChecker.Start()

            Dim Msg_Log As String = " . IE: " & Tela_Pai.Controlador.Controlador_IE_Substituto.Linha.IE_Substituto & " - UF: " & Tela_Pai.Controlador.Controlador_IE_Substituto.Linha.UF & " - Saldo: " & Tela_Pai.Controlador.Controlador_IE_Substituto.Linha.Valor_Saldo_Anterior_ICMS_Substituto
            If Foi_Novo = True Then
                Tela_Pai.Grava_Log("Adicionou uma Inscrição Estadual" & Msg_Log, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Inserir)
            Else
                Tela_Pai.Grava_Log("Alterou uma Inscrição Estadual" & Msg_Log, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Alterar)
            End If
        Catch erro_Campo_Obrigatorio As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Nome_Campo is matched against fixed labels to pick the field to highlight. An
            ' unmatched label still shows the message, with focus left on the save button.
            e.Ocorreu_Erro = True
            Msg_Erro = erro_Campo_Obrigatorio.Message
            Select Case erro_Campo_Obrigatorio.Nome_Campo
                Case "UF"
                    Controle_Foco = Combo_UF
                    Combo_UF.Mensagem_Erro = erro_Campo_Obrigatorio.Message
                Case "Insc. Estadual"
                    Controle_Foco = IE_Substituto
                    IE_Substituto.Mensagem_Erro = erro_Campo_Obrigatorio.Message
                Case "Saldo Ant. do ICMS Subst."
                    Controle_Foco = Saldo_Anterior_ICMS
                    Saldo_Anterior_ICMS.Mensagem_Erro = erro_Campo_Obrigatorio.Message
            End Select
        Catch erro As Exception
            e.Ocorreu_Erro = True
            Msg_Erro = erro.Message
        End Try

        ' The dialog shows only when one of the catch blocks filled Msg_Erro, and focus returns to
        ' Controle_Foco.
        If Msg_Erro <> "" Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Grid_Tela_Em_Si_Nova_IE_Subst_Trib, "Erro", Msg_Erro,,,,,,, Controle_Foco)
        End If

    End Sub

    Private Sub B_Novo_Nova_IE_Subst_Trib_Click() Handles B_Novo_Nova_IE_Subst_Trib.Click

        If _DChecker.Confirma_Cancelar_Alteracoes(B_Adicionar_Nova_IE_Subst_Trib, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Paused while Nova_Linha resets the fields, so the reset is not counted as a user change.
        _DChecker.Pausado = True
        Tela_Pai.Controlador.Controlador_IE_Substituto.Nova_Linha(Tela_Pai.Controlador.Linha.Ordem)
        _DChecker.Start()
        ' Re-enabled because a successful UF lookup below disables the combo.
        Combo_UF.IsEnabled = True
        Combo_UF.Focus()

    End Sub

    Private Sub B_Voltar_Nova_IE_Subst_Trib_Click() Handles B_Voltar_Nova_IE_Subst_Trib.Click

        If _DChecker.Confirma_Cancelar_Alteracoes(B_Adicionar_Nova_IE_Subst_Trib, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Hides this control, then focuses the parent fiscal section's add button.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.UC_Fiscal.B_Adicionar.Focus(), False, Nothing)

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        B_Adicionar_Nova_IE_Subst_Trib.IsEnabled = e.Dirty

    End Sub

    Private Sub Combo_UF_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_UF.SelectionChanged

        ' Pushes the selection to the source at once, so the checks below read the new Linha.UF.
        Combo_UF.GetBindingExpression(Selector.SelectedValueProperty).UpdateSource()

        ' The lookup runs only for an unsaved row (Ordem 0) that has a non-empty UF and an actual
        ' added selection.
        If Tela_Pai.Controlador.Controlador_IE_Substituto.Situacao_Linha = JaltaRio_Classe_Dados.Situacao_Linha.Sem_Linha Then Exit Sub
        If Tela_Pai.Controlador.Controlador_IE_Substituto.Linha.Ordem <> 0 Then Exit Sub
        If Tela_Pai.Controlador.Controlador_IE_Substituto.Linha.UF = String.Empty Then Exit Sub
        If e.AddedItems.Count = 0 Then Exit Sub

        Dim UF_Escolhida As String = Combo_UF.SelectedValue
        _DChecker.Pausado = True
        ' When Acha1 returns True, the checker restarts, UF is locked and focus moves to IE.
        ' Otherwise the checker resumes, so the selection counts as a change.
        If Tela_Pai.Controlador.Controlador_IE_Substituto.Acha1(UF_Escolhida) = True Then
            _DChecker.Start()
            Combo_UF.IsEnabled = False
            IE_Substituto.Focus()
        Else
            _DChecker.Pausado = False
        End If

    End Sub
End Class
