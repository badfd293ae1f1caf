' A WPF control for maintaining the current user's message folders. It binds to a folder
' controller handed in by the parent screen, lets the user create, pick, save and delete folders,
' and hands control back to the parent when closed. A dirty checker watches the current-record
' grid and enables the save button only while edits are pending. It is restarted after a new
' record, a selection change or a save, so that state becomes the clean baseline. Successful saves
' and deletes reload the folder list, and F2, F5 and Escape map to save, new and back.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Excecao.Excecoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Input
Imports S9_Email
Imports S9_Utilitarios_Dados
Imports S9_Sync_Classes
Imports S9_Recursos

Partial Public Class Tela_Pastas
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Tracks unsaved changes inside Grid_Atual, and its DirtyChanged event drives whether B_Gravar
    ''' is enabled.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    Private WithEvents _Controlador_Pastas As Classe_Funcionarios_Pastas_Mensagens
    Private _Tela_Pai As TelaProcessosAcoplavel

    Private Shared Limite_Pastas As Integer = 15
    Private _Primeira_Vez As Boolean

    Public Sub New(ByRef Tela_Pai As TelaProcessosAcoplavel, ByRef Controlador_Pastas As Classe_Funcionarios_Pastas_Mensagens)
        ' This call is required by the designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        'Associa o Controlador de dados com a tela
        _Tela_Pai = Tela_Pai
        _Controlador_Pastas = Controlador_Pastas
        _Controlador_Pastas.Campo_Nome = "Nome"
        ' A blank record is created before the checker starts, so the empty form counts as clean
        ' and saving stays disabled until the user types.
        _Controlador_Pastas.Nova_Linha()

        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Grid_Atual
        _DChecker.Start()

        ' The controller becomes the binding source only after it has its blank record and the
        ' checker is running.
        Me.DataContext = Controlador_Pastas
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Hides the control over 300 ms, then calls the parent's removal routine.
    ''' </summary>
    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        'Ocultar a tela
        Ocultar_Tela(Me, 300, , True, AddressOf _Tela_Pai.Conclui_Remover_Manutencao_Pastas)
    End Sub

    Public Sub B_Novo_Click() Handles B_Novo.Click
        'Verifica se pode inserir uma pasta nova
        If _Controlador_Pastas.Verifica_Limite_Pastas(Ambiente.Usuario_Atual.Instancia.Ordem) = False Then
            Dim dlg As New Dialogo(Tela_Raiz, _
                                                    Tela_Em_Si, _
                                                    "Erro", _
                                                    "Você já possui o limite máximo de pastas.")
            Exit Sub
        End If

        _Controlador_Pastas.Nova_Linha()
        'Muda o foco para o rótulo
        Nome.Focus()
        ' Restarting resets the baseline to the fresh record, so the button state from the
        ' previous record does not carry over.
        _DChecker.Start()

    End Sub


    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        Dim Pasta_Selecionada As Funcionarios_Pastas_Mensagens = ListBox_Pastas.SelectedValue

        If Pasta_Selecionada IsNot Nothing Then
            Dim Qtde_Mensagens As New Classe_Mensagens

            ' Messages are counted by folder name. Any count above zero defers the delete to
            ' Confirmacao_Existem_Mensagens, while an empty folder is deleted at once without
            ' asking.
            If Qtde_Mensagens.Buscar_Contagem(Pasta_Selecionada.Nome) > 0 Then
                Dim dlg As New Dialogo(Tela_Raiz, _
                                       Tela_Em_Si, _
                                       "Confirmação", _
                                       "Existem mensagens salvas na pasta selecionada." & vbCrLf & _
                                       "As mensagens nesta pasta serão excluidas." & vbCrLf & vbCrLf & _
                                       "Deseja realmente excluir a pasta?", _
                                       New String() {"Sim", "Não"}, _
                                       New String() {"Estilo_Botao_Gravar", "Estilo_Botao_Busca"})

                ' The dialog does not block, so the actual deletion happens only when its
                ' completion event fires.
                AddHandler dlg.Dialogo_Concluido, AddressOf Confirmacao_Existem_Mensagens
            Else
                _Controlador_Pastas.Deletar_Linha(Pasta_Selecionada)
                Dim dlg As New Dialogo(Tela_Raiz, _
                                       Tela_Em_Si, _
                                       "Manutenção de Pastas", _
                                       "Apagado")
                Atualizar_Pastas()
            End If
        Else
            Dim dlg As New Dialogo(Tela_Raiz, _
                                   Tela_Em_Si, _
                                   "Erro", _
                                   "Selecione uma linha para apagar.")
        End If
    End Sub

    Private Sub ListBox_Pastas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Pastas.MouseUp
        ' Mouse-ups that the helper reports as not landing on a list item are ignored.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = False Then
            Exit Sub
        End If

        Dim Pasta_Selecionada As Funcionarios_Pastas_Mensagens = ListBox_Pastas.SelectedValue

        If Pasta_Selecionada IsNot Nothing Then
            ' Clicking the folder that is already loaded does nothing, so its pending edits and
            ' dirty baseline are left untouched.
            If Pasta_Selecionada.Ordem = _Controlador_Pastas.Linha.Ordem Then
                Exit Sub
            End If

            ' Loads the record whose Ordem matches the clicked item, then restarts the checker so
            ' the loaded values count as clean.
            _Controlador_Pastas.Acha1(Function(Pasta) Pasta.Ordem = Pasta_Selecionada.Ordem)
            _DChecker.Start()

        End If

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            _Controlador_Pastas.Gravar_Linha()
            Atualizar_Pastas()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim dlg As New Dialogo(Tela_Raiz, _
                                   Tela_Em_Si, _
                                   "Erro", _
                                   ex.Message)
            ' On a validation error for Nome, the field is focused and flagged and the routine
            ' exits before restarting the checker, so the form stays dirty and saving stays
            ' enabled. Errors on other fields fall through to the restart.
            If ex.Nome_Campo = "Nome" Then
                Nome.Focus()
                Nome.Mensagem_Erro = ex.Message
                Exit Sub
            End If
        Catch ex As S9_Excecao.Excecoes.Validacao.Tamanho_String_Maior_Que_Permitido
            Dim dlg As New Dialogo(Tela_Raiz, _
                                   Tela_Em_Si, _
                                   "Erro", _
                                   ex.Message)
            If ex.Campo = "Nome" Then
                Nome.Focus()
                Nome.Mensagem_Erro = ex.Message
                Exit Sub
            End If
        End Try
        ' Reached after a successful save, making the saved values the new clean baseline.
        _DChecker.Start()

    End Sub

    Private Sub Tela_Pastas_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Se não for um elemento do Framework cai fora
        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        ' Localiza a Janela de manutenção em cujo filho o foco está aplicado.
        Dim tela = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Pastas)(CType(e.OriginalSource, UIElement), Nothing)

        ' Se não encontrou sai fora.
        If tela Is Nothing Then Exit Sub

        Select Case e.Key
            Case Key.F2
                ' F2 saves only when there is something to save, but the key is marked handled
                ' either way.
                If tela.B_Gravar.IsEnabled Then
                    tela.B_Gravar.Focus()
                    tela.B_Gravar.Gravar(False)
                End If
                e.Handled = True
            Case Key.F5
                tela.B_Novo_Click()
                e.Handled = True
            Case Key.Escape
                tela.B_Voltar_Click()
                e.Handled = True
        End Select
    End Sub

    Public Sub Atualizar_Pastas()
        _Controlador_Pastas.Pesquisar_Pastas()
    End Sub

    Private Sub Confirmacao_Existem_Mensagens(Dlg As Dialogo, e As Dialogo_Concluido_EventArgs)
        ' The folder is read from the current list selection at the moment the dialog closes.
        Dim Pasta As Funcionarios_Pastas_Mensagens = ListBox_Pastas.SelectedValue
        If Dlg.Botao_Selecionado = "Sim" Then

            ' The confirmed path passes True, unlike the immediate delete used for empty folders.
            _Controlador_Pastas.Deletar_Linha(Pasta, True)
            Dim dlg2 As New Dialogo(Tela_Raiz, _
                                   Tela_Em_Si, _
                                   "Manutenção de Pastas", _
                                   "Apagado")
        End If
        ' The list is reloaded whichever button was chosen, including "Não".
        Atualizar_Pastas()
    End Sub

End Class
