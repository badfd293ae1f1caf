' Form for adding or editing one holiday of a branch inside the parent parameters screen. A dirty
' checker watches Grid_Conteudo; it is started on first load, after starting a new entry and after
' each save, and its DirtyChanged event switches the save button on and off. Saving goes through
' the parent controller's holiday controller, reloads the holiday list and writes an activity log
' and a control log. Leaving hides the form and returns focus to the parent's add or edit button.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Excecao
Imports S9_Funcoes

Partial Public Class UC_Parametros_Filial_Feriados_Novo

#Region "Propriedades"

    ''' <summary>
    ''' True when the form is adding a holiday, false when editing; it picks which parent button
    ''' gets focus on exit, and B_Novo sets it to true.
    ''' </summary>
    Private _Novo As Boolean
    Private _Tela_Pai As Tela_Parametros_Filial
    Public Property Tela_Pai() As Tela_Parametros_Filial
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Parametros_Filial)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the DirtyChanged handler below binds to it; the constructor sets the
    ''' grid it watches.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker

#End Region

#Region "Constructor"

    Public Sub New(ByVal Novo As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        _DChecker.Container = Grid_Conteudo
        ' Add any initialization after the InitializeComponent() call.
        _Novo = Novo

    End Sub

#End Region

#Region "Click Botões"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return
        ' After the 300 ms hide, the callback restores focus in the parent and raises a property
        ' change for Lista_Tem_Registros so the parent refreshes state that depends on the list.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            If _Novo Then
                                                                Me.Tela_Pai.UC_Feriados.B_Adicionar_Feriado.Focus()
                                                            Else
                                                                Me.Tela_Pai.UC_Feriados.B_Editar_Feriado.Focus()
                                                            End If
                                                            Me.Tela_Pai.Controlador.Controlador_Feriados.Envia_Propriedade_Alterada("Lista_Tem_Registros")
                                                        End Sub, False, Nothing)
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Return
        _Novo = True
        ' Paused while Nova_Linha replaces the bound row, so the reset values are not counted as
        ' edits; Start below takes a fresh baseline.
        _DChecker.Pausado = True
        Me.Tela_Pai.Controlador.Controlador_Feriados.Nova_Linha(Me.Tela_Pai.Controlador.Linha.Ordem)
        Me.Data_Feriado.IsEnabled = True
        Me.Data_Feriado.Focus()
        Funcoes.Limpa_Mensagens_Erro(Me)
        _DChecker.Start()
    End Sub

#End Region

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save is enabled only while there are unsaved changes, which also gates the F2 shortcut.
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' Control handed to the dialogs below; it stays the date field unless a blank "Tipo" field
        ' switches it.
        Dim args As Object = Me.Data_Feriado
        ' With no pending changes the save is marked as failed, tracking restarts and a dialog is
        ' shown.
        If Not _DChecker.IsDirty Then
            e.Ocorreu_Erro = True
            _DChecker.Start()
            Dialogo.Exibir(Me.Tela_Raiz_Novo_Feriado, Me.Tela_Em_Si_Novo_Feriado, "Erro", "Já existe este feriado cadastrado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Me.Feriado_Empresa, Nothing)
            Return
        End If

        Dim msg_controle As String
        Dim nova As Boolean
        Dim msg_arguments As String

        Try
            ' Read before Gravar_Linha, so it reflects the row's state before saving; an Ordem of
            ' 0 counts as a new holiday and is logged as INC, otherwise as UPD.
            nova = Me.Tela_Pai.Controlador.Controlador_Feriados.Linha.Ordem = 0
            Me.Tela_Pai.Controlador.Controlador_Feriados.Gravar_Linha()
            ' Restarting after a successful save takes a new baseline, so the saved values no
            ' longer count as changes.
            _DChecker.Start()
            ' The parent's checker is paused around the list reload, so refreshing the list is not
            ' counted as a change to the parent screen.
            Me.Tela_Pai.DChecker.Pausado = True
            Me.Tela_Pai.Controlador.Controlador_Feriados.Pesquisar(Me.Tela_Pai.Controlador.Linha.Ordem)
            Me.Tela_Pai.DChecker.Pausado = False

            msg_arguments = ". Descrição: " & Me.Tela_Pai.Controlador.Controlador_Feriados.Linha.Descricao & " - Data: " & Me.Tela_Pai.Controlador.Controlador_Feriados.Linha.Data_Feriado

            If nova Then
                Me.Tela_Pai.Grava_Log("Adicionou um Feriado" & msg_arguments, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.INC)
            Else
                Me.Tela_Pai.Grava_Log("Alterou um Feriado" & msg_arguments, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.UPD)
            End If
            msg_controle = "Alterou o registro " & Me.Tela_Pai.Controlador.Linha.Codigo
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.FILIAL,
                                                  S9_Classe_Dados.Util.Log.Enum.Telas.UC_Parametros_Filial_Feriados_Novo,
                                                  S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.GRAVAR,
                                                  msg_controle)


            Me.B_Novo.Focus()
        Catch ex_validacao As Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Select Case ex_validacao.Nome_Campo
                Case "Data"
                    Data_Feriado.Mensagem_Erro = ex_validacao.Message
                Case "Tipo"
                    args = Me.Feriado_Empresa
            End Select
            Dialogo.Exibir(Me.Tela_Raiz_Novo_Feriado, Me.Tela_Em_Si_Novo_Feriado, "Atenção", ex_validacao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, args, Nothing)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Me.Tela_Raiz_Novo_Feriado, Me.Tela_Em_Si_Novo_Feriado, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, args, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' F2 saves, F5 starts a new entry and Esc goes back, each only while its button is enabled,
    ''' and the key is then marked as handled.
    ''' </summary>
    Private Sub Tela_Operacoes_Saida_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 AndAlso Me.B_Gravar.IsEnabled Then
            e.Handled = True
            Me.B_Gravar.Focus()
            Me.B_Gravar.Gravar(False)
        End If
        If e.Key = Key.F5 AndAlso Me.B_Novo.IsEnabled Then
            e.Handled = True
            Me.B_Novo_Click()
        End If
        If e.Key = Key.Escape AndAlso Me.B_Voltar.IsEnabled Then
            e.Handled = True
            Me.B_Voltar_Click()
        End If
    End Sub

    Private Sub UC_Parametros_Filial_Feriados_Novo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so focus and tracking start
        ' happen only on the first Loaded, even though WPF can raise Loaded again.
        Static Ja_Carregado As Boolean
        If Ja_Carregado Then Return
        Ja_Carregado = True
        Me.Data_Feriado.Focus()
        _DChecker.Start()
    End Sub

End Class
