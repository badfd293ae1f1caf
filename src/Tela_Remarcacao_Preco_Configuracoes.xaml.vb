' Settings panel for price remarking, shown over a parent Tela_Remarcacao_Preco, that edits the
' configuration held by the parent's Controlador_Configuracoes, chiefly the folder for XML files.
' The constructor loads the settings through Pesquisar and points the dirty checker at
' Tela_Raiz_Configuracao. The first Loaded event starts tracking, and from then on the save button
' is enabled only while there are unsaved changes. Saving calls Gravar, restarts tracking and
' writes a log entry. Leaving asks before discarding edits, cancels them on the controller, hides
' the panel and moves focus back into the parent, with F2 and Escape mapped to save and leave.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_DirtyChecker

Partial Public Class Tela_Remarcacao_Preco_Configuracoes
    Inherits UserControl

    ''' <summary>
    ''' Tracks edits inside its Container once Start is called, and its DirtyChanged event drives
    ''' the save button.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker

    Private _Tela_Pai As Tela_Remarcacao_Preco
    Public Property Tela_Pai() As Tela_Remarcacao_Preco
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal Value As Tela_Remarcacao_Preco)
            _Tela_Pai = Value
        End Set
    End Property

    Sub New(ByVal Tela_Pai As Tela_Remarcacao_Preco)
        InitializeComponent()
        Me.Tela_Pai = Tela_Pai
        ' Loads the settings before the first Loaded event starts the checker, so the loaded
        ' values are the baseline that later edits are compared against.
        Tela_Pai.Controlador.Controlador_Configuracoes.Pesquisar()
        _DChecker.Container = Tela_Raiz_Configuracao
    End Sub

#Region " BOTÕES RODAPÉ "

    Private Sub B_Voltar_Configuracao_Click() Handles B_Voltar_Configuracao.Click
        ' Stops here when the user declines to discard unsaved changes, so nothing is cancelled or
        ' hidden.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Configuracao, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' Reverts the controller's pending edits so the parent does not keep values that were
        ' never saved.
        Tela_Pai.Controlador.Controlador_Configuracoes.Cancela_Alteracoes()

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, _
                                                    Sub()
                                                        ' Runs after the hide animation and raises a change
                                                        ' notice for Controlador_Configuracoes so bindings
                                                        ' on the parent refresh before focus is placed.
                                                        Tela_Pai.Controlador.Envia_Propriedade_Alterada("Controlador_Configuracoes")

                                                        ' Any menu page other than the first focuses the
                                                        ' currency search in the filters. On the first page,
                                                        ' with corporate mode off, the add button gets
                                                        ' focus. With it on, the configuration name gets
                                                        ' focus when the current line's Ordem is 0,
                                                        ' otherwise the add button does.
                                                        If Tela_Pai.Slider_Menu.SelectedIndex <> 0 Then
                                                            Tela_Pai.UC_Remarca_Preco_Filtros.Busca_Moeda.Focus()
                                                        Else
                                                            If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = False Then
                                                                Tela_Pai.UC_Remarcacao_Preco_Geral.PART_Adicionar.Focus()
                                                            Else

                                                                If Tela_Pai.Controlador.Linha.Ordem = 0 Then
                                                                    Tela_Pai.UC_Remarcacao_Preco_Geral.Nome_Configuracao.Focus()
                                                                Else
                                                                    Tela_Pai.UC_Remarcacao_Preco_Geral.PART_Adicionar.Focus()
                                                                End If
                                                            End If
                                                        End If
                                                    End Sub, False, Nothing)

    End Sub

    Private Sub B_Gravar_Configuracao_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Configuracao.Valida_Gravacao
        Dim Mensagem As String
        Dim Controle As Control = B_Gravar_Configuracao
        Try
            Tela_Pai.Controlador.Controlador_Configuracoes.Gravar()
            ' Restarts tracking so the saved values become the new baseline and the save button
            ' turns off again.
            _DChecker.Start()
            Dim _Log As String = "Alterou a configuração "
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Pedido_Venda, S9_Classe_Dados.Util.Log.Enum.Telas.Controladoria_Preco_Remarcacao, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Configuracao, _Log)
        Catch _ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem = _ex.Message
            e.Ocorreu_Erro = True
            ' Only an empty "Caminho do Arquivo" is tied to a field: that field shows the error
            ' text and receives focus from the dialog, while any other field leaves focus on the
            ' save button.
            Select Case _ex.Nome_Campo
                Case "Caminho do Arquivo"
                    Controle = Caminho_Arquivo
                    Caminho_Arquivo.Mensagem_Erro = Mensagem
                Case Else
            End Select
        Catch _ex As Exception
            Mensagem = _ex.Message
            e.Ocorreu_Erro = True
        Finally
        End Try
        ' Mensagem is assigned only in the catch blocks, so the dialog appears only when saving
        ' failed.
        If Mensagem <> "" Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz_Configuracao, Tela_Em_Si_Configuracao, "Atenção", Mensagem, , , False, , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, , Controle)
        End If
    End Sub

#End Region

#Region " HANDLES DE COMPONENTES "

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Configuracao.IsEnabled = e.Dirty
    End Sub


#End Region
#Region "Teclas de Atalho"
    Private Sub Tela_Remarcacao_Preco_Configuracoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released in Case Else, so only F2 and Escape are
        ' consumed.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' F2 does nothing while the button is disabled, which is while no changes are
                ' pending.
                If B_Gravar_Configuracao.IsEnabled Then
                    B_Gravar_Configuracao.Gravar(False)
                End If
            Case Key.Escape
                B_Voltar_Configuracao_Click()
            Case Else
                e.Handled = False
        End Select

    End Sub
#End Region

    Private Sub Tela_Remarcacao_Preco_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The static flag makes the checker start only on the first Loaded event, even if the
        ' panel is loaded again later.
        Static Dados_Carregados As Boolean = False
        If Dados_Carregados Then
            Exit Sub
        End If
        Dados_Carregados = True

        _DChecker.Start()

    End Sub

    Private Sub Alterar_Caminho_Click(sender As Object, e As RoutedEventArgs) Handles Alterar_Caminho.Click
        Dim FBD As New Forms.FolderBrowserDialog()
        FBD.Description = "Caminho Arquivos XML"

        ' An empty selected path is ignored, the same as Cancel.
        If FBD.ShowDialog() <> Forms.DialogResult.Cancel Then
            If FBD.SelectedPath = "" Then
                Exit Sub
            End If
            Caminho_Arquivo.Text = FBD.SelectedPath
            ' Pushes the new path into the bound source immediately rather than waiting for the
            ' binding's own trigger, then enables saving directly, whatever state the checker
            ' reports.
            Caminho_Arquivo.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            B_Gravar_Configuracao.IsEnabled = True
        End If
    End Sub


End Class
