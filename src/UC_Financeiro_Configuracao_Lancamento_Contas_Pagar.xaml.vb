' A settings screen for payable-account posting configuration, bound to a
' Classe_Financeiro_Contas_Configuracoes_v2 controller that the constructor receives and sets as
' DataContext. A DirtyChecker watches Grid_Raiz and enables B_Gravar only while there are unsaved
' edits. On first load it starts the checker and then loads the stored settings. Saving, through
' the button or F2, writes through the controller, logs the change and starts the checker again.
' Leaving, through the button or Escape, asks for confirmation when there are unsaved edits, then
' discards them, logs the exit and hides the screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Formularios
Imports S9_Utilitarios_Dados

Partial Public Class UC_Financeiro_Configuracao_Lancamento_Contas_Pagar

#Region " Procedimentos e funções - REGION "

    Private _Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            Return _Controlador_Configuracao
        End Get
    End Property

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Stops here if the user chooses not to discard unsaved edits. Otherwise the controller's
        ' pending changes are cancelled before the screen is hidden.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub
        Controlador_Configuracao.Cancela_Alteracoes()
        Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros, S9_Classe_Dados.Util.Log.Enum.Telas.Configuração_Plano_de_Contas_Lançamento, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Saiu)
        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub


#End Region

#Region " Construtor e Destruidor - REGION"

    Public Sub New(ByVal Controlador As Classe_Financeiro_Contas_Configuracoes_v2)

        ' This call is required by the designer.
        InitializeComponent()
        ' The checker is created after InitializeComponent, because it needs Grid_Raiz to exist to
        ' use it as the container it watches.
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Grid_Raiz
        _Controlador_Configuracao = Controlador
        Me.DataContext = _Controlador_Configuracao
    End Sub


#End Region

#Region " Procedimentos, funções e structure auxiliares "

    Private Sub Plano_Contas_Varias_Contas_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Busca_Varias_Contas.Clicou_Lupa
        Controlador_Configuracao.Detalhe_Plano_Contas3_RecDesp.Selecionar(Tela_Raiz_Pai, Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Text_Busca_Varias_Contas, Nothing, Text_Busca_Varias_Contas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Text_Busca_Varias_Contas, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
        Text_Busca_Varias_Contas.Reseta_7_Segundos()
    End Sub

#End Region

#Region " Eventos de Tela - REGION "

    Private Sub UC_Financeiro_Configuracao_Lancamento_Contas_Pagar_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Static Ja_Carregou As Boolean
        ' The static flag keeps a repeated Loaded event from starting the checker again and
        ' reloading the settings over edits the user has made.
        If Ja_Carregou Then Exit Sub
        Ja_Carregou = True
        _DChecker.Start()
        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()
    End Sub

#End Region

#Region " DirtyChecker - Saída segura "
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    ''' <summary>
    ''' Keeps the save button in step with the checker, so it is disabled whenever there is nothing
    ''' to save.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Controlador_Configuracao.Salvar_Configuracoes(False)
        Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros, S9_Classe_Dados.Util.Log.Enum.Telas.Configuração_Plano_de_Contas_Lançamento, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Alterou, "Alterou configurações da tela")
        ' This is the same call used on load, so the checker starts over from the state just
        ' saved, and B_Gravar then depends on edits made after this save.
        _DChecker.Start()
    End Sub

#End Region

#Region " Tela - Cabecalho e Rodape "

    Private Sub Tela_Configuracoes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled by default. Only keys other than F2 and Escape fall through
        ' to Case Else and are let go on.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Focus moves to the button before saving, so an edit still being made in a
                    ' focused field leaves that field before Gravar runs. F2 does nothing while
                    ' the button is disabled.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region " Eventos de configurações"
    Private ReadOnly Property Tela_Pai As AccountEntryScreen
        Get
            ' The ancestor is cached in a static after the first successful lookup. If the search
            ' returns Nothing, it is tried again on the next access.
            Static Tela_Pai_Real As AccountEntryScreen
            If Tela_Pai_Real Is Nothing Then
                Tela_Pai_Real = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of AccountEntryScreen)(Me, Nothing)
            End If
            Return Tela_Pai_Real
        End Get
    End Property

    Private ReadOnly Property Tela_Raiz_Pai As Grid
        Get
            Return Tela_Pai.Tela_Raiz
        End Get
    End Property

    Private Sub B_Ajuda_Varias_Contas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Varias_Contas.MouseUp
        Static Popup_Ajuda_Varias_Contas_Real As Ajuda_Configuracao_Contas_Pagar_Plano_3
        ' One popup instance is reused. A new one is created and shown only when none exists or
        ' the last one is closing or closed, so repeated clicks do not stack popups.
        If Popup_Ajuda_Varias_Contas_Real Is Nothing OrElse Popup_Ajuda_Varias_Contas_Real.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando_Fechado Then
            Popup_Ajuda_Varias_Contas_Real = New Ajuda_Configuracao_Contas_Pagar_Plano_3
            Popup_Ajuda_Varias_Contas_Real.Mostrar(Me, B_Ajuda_Varias_Contas)
        End If
    End Sub

#End Region

End Class
