' Provides the form for adding or editing one department's share of a cost center's costs, working
' through the parent screen's department controller. Once the control first loads, a DirtyChecker
' watches the fields inside Grid_Host and keeps the save button enabled only while something has
' changed. Starting a new row and leaving both ask before discarding unsaved changes. Saving
' offers to merge with an existing row for the same department, writes the row, reloads the list
' for the current cost center and restarts change tracking. Validation failures raised as
' exceptions are shown against the field concerned, and F2, F5 and Escape act as save, new and
' back.
#Region "Imports"

Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Forms.Integration
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.JaltaRioClasse_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Utilitarios_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Drawing.Printing
Imports S9_DirtyChecker
Imports System.Windows.Controls.Primitives

#End Region

Public Class UC_Nova_Divisao_Custos_Departamento

#Region "Blocos de Controle"

    ''' <summary>
    ''' The lookup, save and new handlers reach the controllers through this property, so it must be
    ''' assigned before the user can trigger any of them.
    ''' </summary>
    Public Property Tela_Pai As CostCenterScreen
    ''' <summary>
    ''' Declared WithEvents so that DirtyChanged is wired to the handler below; it tracks nothing
    ''' until Container is set and Start is called.
    ''' </summary>
    Dim WithEvents _DChecker As New DirtyChecker

#End Region


#Region "Construtor"

    ''' <summary>
    ''' Editando only changes the header text; it does not load or select any row.
    ''' </summary>
    Public Sub New(Optional Editando As Boolean = False)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        'Se eu estiver editando
        If Editando Then Cab_Nome.Text = "Editar Divisão de Custos por Departamento"

    End Sub

#End Region


#Region "Funções e Rotinas"

    ''' <summary>
    ''' Verifica alterações pendentes e, havendo, pergunta se deseja sair mesmo assim.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar_Nova_Divisao.Click

        'Verifico se algo foi alterado
        If Not _DChecker.Confirma_Cancelar_Alteracoes(
                B_Gravar_Nova_Divisao, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub
        'Fechar a tela
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    ''' <summary>
    ''' Abre tela de busca de departamentos
    ''' </summary>
    Private Sub Departamento_Busca_Clicou_Lupa(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Departamento_Busca.Clicou_Lupa

        ' Opens the department search, passing both the current text of Departamento_Busca and the
        ' box itself, along with the Percentual control.
        Tela_Pai.Controlador.Controlador_Departamento.Detalhe_Departamento.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Departamentos - Busca", Percentual,
                                                                   Nothing,
                                                                   Departamento_Busca.Text,
                                                                   Nothing, Nothing,
                                                                   Nothing, "",
                                                                   Nothing, Nothing, New Thickness(150, 50, 150, 50), Departamento_Busca, False, False)

    End Sub

    ''' <summary>
    ''' Verificar Alterações para habilitar a gravação
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The enabled state mirrors the dirty flag, so with no pending change the button stays
        ' disabled and F2 does nothing.
        B_Gravar_Nova_Divisao.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Começa checagem das mudanças
    ''' </summary>
    Private _Loaded_Ja_Rodou As Boolean
    ''' <summary>
    ''' WPF can raise Loaded more than once, for example when the control is re-added to the visual
    ''' tree, so this setup is guarded.
    ''' </summary>
    Private Sub UC_Nova_Divisao_Custos_Departamento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Without this flag, a second Loaded would call Start again and reset the baseline of
        ' unsaved edits.
        If _Loaded_Ja_Rodou Then Exit Sub
        _Loaded_Ja_Rodou = True

        'Começar a checar as alterações
        _DChecker.Container = Grid_Host
        ' Container has to be set before Start so the checker knows which controls to watch.
        _DChecker.Start()

        ' Focus starts on the department field because it is the first value the user fills in.
        Departamento_Busca.Focus()
    End Sub

    ''' <summary>
    ''' Gravar Dados
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_Nova_Divisao.Valida_Gravacao

        ' This is the fallback focus target when a caught exception does not match any known
        ' field.
        Dim Controle_Foco As Control = B_Novo_Nova_Divisao
        'tente
        Try

            'limpe mensagens
            Funcoes.Limpa_Mensagens_Erro(Me)

            ' Holds the percentage the user typed, because Acha1 replaces the current line with
            ' the existing row and its stored value.
            Dim Percentual__Jah_Existia As Decimal

            'se já exisitir
            If Me.Tela_Pai.Controlador.Controlador_Departamento.Departamento_JaExisteNaLista Then
                ' Choosing "Sim" turns the save into an edit of the existing row for this cost
                ' center and department instead of adding a duplicate.
                If Dialogo_Modal.Mostrar("Atenção", $"Já existe esse departamento cadastrado para o centro de custo. Deseja " &
                                         $"alterar?", B_Gravar_Nova_Divisao, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, _
                                        Botao_Padrao:="Sim") = "Sim" Then
                    'guarda o percentual informado
                    Percentual__Jah_Existia = Tela_Pai.Controlador.Controlador_Departamento.Linha.Percentual

                    'localiza a linha existente
                    Tela_Pai.Controlador.Controlador_Departamento.Acha1(Function(Departamento) _
                                                                                   Departamento.Ordem_Centro_Custo = _
                                                                                       Tela_Pai.Controlador.Linha.Ordem And _
                                                                                   Departamento.Ordem_Departamento = _
                                                                                       Tela_Pai.Controlador.Controlador_Departamento.Linha.Ordem_Departamento, Nothing, True)

                    ' This reapplies the typed value to the row that was found. For example, if
                    ' the stored row holds 30 and the user typed 45, the line holds 30 after
                    ' Acha1, is set back to 45 here, and Gravar_Linha stores 45.
                    Tela_Pai.Controlador.Controlador_Departamento.Linha.Percentual = Percentual__Jah_Existia

                    'alterar cabeçalho
                    Cab_Nome.Text = "Editar Divisão de Custos por Departamento"
                Else
                    ' Choosing "Não" writes nothing and returns focus to the department field so
                    ' the user can pick another.
                    Departamento_Busca.Focus()
                    ' Ocorreu_Erro tells the save button that this attempt failed.
                    e.Ocorreu_Erro = True
                    Exit Sub
                End If
            End If

            ' Any validation exception thrown from here on is routed to the Catch blocks below,
            ' and the reload that follows is skipped.
            Tela_Pai.Controlador.Controlador_Departamento.Gravar_Linha()

            ' Re-queries the department rows by the current cost center's Ordem so the list
            ' reflects the write.
            Tela_Pai.Controlador.Controlador_Departamento.Pesquisar(
               Tela_Pai.Controlador.Linha.Ordem)

            ' The department is locked after a save, so further saves change the same row;
            ' B_Novo_Click unlocks it.
            Departamento_Busca.IsEnabled = False
            ' Restarting makes the saved values the new clean baseline, which disables the save
            ' button again.
            _DChecker.Start()

            'senão
        Catch ex As Campo_Obrigatorio_Branco
            'existe erro
            e.Ocorreu_Erro = True

            'selecione objeto necessário
            Select Case ex.Nome_Campo
                ' This field has no error message of its own here, so only the focus moves, to the
                ' new button.
                Case "Código Centro de Custo"
                    Controle_Foco = B_Novo_Nova_Divisao
                Case "Departamento"
                    Controle_Foco = Departamento_Busca
                    Departamento_Busca.Mensagem_Erro = ex.Message
                ' Sets an error message on the Percentual field and focuses it.
                Case "Percentual"
                    Controle_Foco = Percentual
                    Percentual.Mensagem_Erro = ex.Message
            End Select

            'mostre
            Dim x As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,
                                 Controle_Foco:=Controle_Foco)
            'trata valor já existe exception
        Catch ex As Valor_Ja_Esta_na_Lista
            'existe erro
            e.Ocorreu_Erro = True
            'selecione objeto necessário
            If ex.Nome_Campo.Contains("departamento") Then
                Controle_Foco = Departamento_Busca
                Departamento_Busca.Mensagem_Erro = ex.Message
            End If
            'mostre
            Dim x As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,
                                 Controle_Foco:=Controle_Foco)
            'trata valor fora do limite
        Catch ex As Valor_Fora_Limites
            'existe erro
            e.Ocorreu_Erro = True
            'selecione objeto necessário
            Select Case ex.Campo
                ' A percentage outside its allowed range is flagged on the Percentual field.
                Case "Percentual"
                    Controle_Foco = Percentual
                    Percentual.Mensagem_Erro = ex.Message
                ' When the cost center's total is already at 100%, nothing more can be added, so
                ' focus goes to the back button and a fixed message replaces the exception text on
                ' both the field and the dialog.
                Case "Limite"
                    Controle_Foco = B_Voltar_Nova_Divisao
                    Percentual.Mensagem_Erro = "O valor total já atingiu 100% dos custos."
            End Select

            'mostre
            Dim x As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", IIf(ex.Campo <> "Limite", ex.Message,
                                                                             "O valor total já atingiu 100% dos custos."),
                                 Controle_Foco:=Controle_Foco)
            'se não
        Catch ex As Exception
            'existe erro
            e.Ocorreu_Erro = True

            'mostre
            Dim x As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message,
                                 Controle_Foco:=Controle_Foco)
        End Try

    End Sub

    ''' <summary>
    ''' limpa tela para novo registro
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo_Nova_Divisao.Click

        'Verifico se algo foi alterado
        If Not _DChecker.Confirma_Cancelar_Alteracoes(
                B_Gravar_Nova_Divisao, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub

        'Limpar Mensagens de Erro
        Funcoes.Limpa_Mensagens_Erro(Me)

        'esconda o botão gravado
        B_Gravar_Nova_Divisao.Ocultar_Gravado()

        ' A new row needs a department chosen, so the lookup is enabled again after a save locked
        ' it.
        Departamento_Busca.IsEnabled = True
        ' Tracking is paused while Nova_Linha replaces the row, and then restarted so that the
        ' blank row becomes the baseline rather than counting as a user change.
        _DChecker.Pausado = True
        'Nova Linha
        Me.Tela_Pai.Controlador.Controlador_Departamento.Nova_Linha(Me.Tela_Pai.Controlador.Linha.Ordem)
        'Mudar Cabeçalho
        Cab_Nome.Text = "Nova Divisão de Custos por Departamento"
        _DChecker.Start()
        'Focar
        Departamento_Busca.Focus()
    End Sub

    ''' <summary>
    ''' Armazena teclas de atalho
    ''' </summary>
    Private Sub UC_Nova_Divisao_Custos_Departamento_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        ' The original source may not be a UIElement, and such key presses are ignored.
        Dim U As UIElement = TryCast(e.OriginalSource, UIElement)
        'se não for o tipo de elemento esperado
        If U Is Nothing Then Exit Sub

        'ache o control pai
        Dim Tela_Divisao_Custo_Departamento = Arvore_Visual.Localiza_Visual_Parent(Of UC_Nova_Divisao_Custos_Departamento)(U, Nothing)
        'ache o dialogo pai
        Dim Dialogo_Pai As S9_Funcoes.Dialogo = Arvore_Visual.Localiza_Visual_Parent(Of S9_Funcoes.Dialogo)(U, Nothing)
        'se estiver dentro de um diálogo não processe isso
        If Not Dialogo_Pai Is Nothing Then Exit Sub
        'Se não achou retorne
        If Tela_Divisao_Custo_Departamento Is Nothing Then Exit Sub

        ' Keys are handled only when the focus is inside this control and not inside a dialog
        ' opened over it.
        Select Case e.Key
            'grava e fica
            Case Key.F2

                'Se puder gravar
                If Tela_Divisao_Custo_Departamento.B_Gravar_Nova_Divisao.IsEnabled Then
                    'Foca
                    Tela_Divisao_Custo_Departamento.B_Gravar_Nova_Divisao.Focus()
                    'Gravar
                    Tela_Divisao_Custo_Departamento.B_Gravar_Nova_Divisao.Gravar()
                End If
                'handled
                e.Handled = True
                ' Handled is set even when the button is disabled, so the key does not also reach
                ' the enclosing screens.
                Exit Sub

                'novo
            Case Key.F5
                'se puder novo
                If Tela_Divisao_Custo_Departamento.B_Novo_Nova_Divisao.IsEnabled Then
                    'chame o sub do botão novo
                    Tela_Divisao_Custo_Departamento.B_Novo_Click()
                End If
                'handled
                e.Handled = True
                Exit Sub

            ' Escape runs the same confirmation as the back button, so unsaved edits still prompt
            ' before the screen hides.
            Case Key.Escape
                'se puder voltar
                If Tela_Divisao_Custo_Departamento.B_Voltar_Nova_Divisao.IsEnabled Then
                    'chame o esub do botão voltar
                    Tela_Divisao_Custo_Departamento.B_Voltar_Click()
                End If
                'handled
                e.Handled = True
                Exit Sub


        End Select

    End Sub

#End Region

End Class
