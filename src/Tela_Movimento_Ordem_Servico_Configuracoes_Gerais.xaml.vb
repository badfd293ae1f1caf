' Code-behind for the general settings screen of service orders, which hosts a details tab and a
' tab of type and situation lists. It builds one settings controller and loads both of its lists.
' It then binds the screen to that controller and watches the host grid for changes, so the save
' button is enabled only while something is dirty. Saving checks the user's permission first, then
' maps a blank required field back to its text box. Closing is blocked until at least one
' situation is marked as concluded, and unsaved changes need the user's confirmation.
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Funcoes
Imports System.Windows
Imports Xceed.Wpf.Toolkit
Imports S9_Ambiente
Imports S9_Classes
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls.JaltaRioButton_Gravar
Imports S9_DirtyChecker
Imports S9_Funcoes.Seguranca
Imports S9_Excecao

Public Class Tela_Movimento_Ordem_Servico_Configuracoes_Gerais
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' Enumerador da tela
    ''' </summary>
    ''' <returns>Enumerador da tela</returns>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            ' The same value is passed to the help opener when F1 is pressed.
            Return 170
        End Get
    End Property
    Private WithEvents _DChecker As DirtyChecker
    Private WithEvents _Controlador As Classe_Configuracoes_Gerais_Ordem_Servico
    ''' <summary>
    ''' Classe de controle Configuracoes_Gerais_OS
    ''' </summary>
    ''' <returns>Classe de controle Configuracoes_Gerais_OS</returns>
    Public ReadOnly Property Controlador As Classe_Configuracoes_Gerais_Ordem_Servico
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Configuracoes_Gerais_Ordem_Servico()
            End If
            Return _Controlador
        End Get
    End Property

    Private WithEvents _Tela_Adicionar_Situacao As Tela_Movimento_Ordem_Servico_Configuracoes_Adicionar_Situacao
    Private WithEvents _Tela_Adicionar_Tipo As Tela_Movimento_Ordem_Servico_Configuracoes_Adicionar_Tipo

    ''' <summary>
    ''' Both user controls are taken from the tab items that host them, so they exist only after
    ''' InitializeComponent has run.
    ''' </summary>
    Public ReadOnly Property UC_Listas As UC_Movimento_Ordem_Servico_Configuracoes_Gerais_Listas
        Get
            Return Aba_Tipos_Situacoes.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Detalhes As UC_Movimento_Ordem_Servico_Configuracoes_Gerais_Detalhes
        Get
            Return Aba_Detalhes.UserControl
        End Get
    End Property
    Sub New()
        InitializeComponent()
        _DChecker = New DirtyChecker()
        _DChecker.Container = Grid_Host
        ' Both lists are searched before the controller becomes the DataContext, so bindings see
        ' them already filled.
        Me.Controlador.Controlador_Situacoes.Pesquisar()
        Me.Controlador.Controlador_Tipos.Pesquisar()
        ' The child controls get a reference back to this screen so they can call Insere_Tela_*
        ' and Remove_Tela_*.
        Me.UC_Detalhes.Tela_Pai = Me
        Me.UC_Listas.Tela_Pai = Me
        Me.AddHandler(JaltaRioCabecalho.Antes_FecharEvent, New ControleTelaEventHandler(AddressOf Botoes_Controle_Tela_Antes_Fechar))
        Me.DataContext = Controlador
    End Sub

    Private Sub Tela_Movimento_Ordem_Servico_Configuracoes_Gerais_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance and starts as False, so Start
        ' runs only on the first Loaded event even if the screen is loaded again.
        Static TELA_JA_FOI_CARREGADA As Boolean = Nothing
        If TELA_JA_FOI_CARREGADA Then Exit Sub
        TELA_JA_FOI_CARREGADA = True
        _DChecker.Start()

    End Sub
    Private Sub Tela_Movimento_Ordem_Servico_Configuracoes_Gerais_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front; the Case Else branch clears the flag so unlisted
        ' keys keep routing.
        e.Handled = True
        Select Case e.Key

            Case Key.F1
                'Abre a tela de ajuda na pesquisa
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                'Confirma Operação Atual/Próxima
                If B_Gravar.IsEnabled Then
                    ' Focus moves to the button before saving so that a text box bound with WPF's
                    ' default LostFocus trigger pushes its value first. F2 does nothing while the
                    ' button is disabled, which means nothing is dirty.
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If

            Case Key.Escape
                'Fecha Tela Atual
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Public Overridable Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' The focus target defaults to the save button and is replaced only when a blank field can
        ' be matched to a text box.
        Dim Controle_Foco As Control = B_Gravar
        Dim Mensagem As String = ""
        ' Without the alter permission the save is flagged as failed and no dialog is shown here.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, Enumerador.Tela_Origem_Logs.Configuracoes_Gerais_OS.ToString(), Classe_Segurancas.Tipo_Funcao.Alterar, B_Gravar) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If
        Try
            Controlador.Gravar_Linha()
            ' After a successful save the checker is restarted, so the dirty state is reset from
            ' this point.
            _DChecker.Start()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Mensagem = ex.Message
            ' Only the names "Detalhe 1" to "Detalhe 8" are mapped; for example "Detalhe 3"
            ' focuses Text_Detalhe3 and shows the message on it. Any other name only shows the
            ' dialog, with focus on the save button.
            Select Case ex.Nome_Campo
                Case "Detalhe 1"
                    Controle_Foco = Me.UC_Detalhes.Text_Detalhe1
                    Me.UC_Detalhes.Text_Detalhe1.Mensagem_Erro = ex.Message
                Case "Detalhe 2"
                    Controle_Foco = Me.UC_Detalhes.Text_Detalhe2
                    Me.UC_Detalhes.Text_Detalhe2.Mensagem_Erro = ex.Message
                Case "Detalhe 3"
                    Controle_Foco = Me.UC_Detalhes.Text_Detalhe3
                    Me.UC_Detalhes.Text_Detalhe3.Mensagem_Erro = ex.Message
                Case "Detalhe 4"
                    Controle_Foco = Me.UC_Detalhes.Text_Detalhe4
                    Me.UC_Detalhes.Text_Detalhe4.Mensagem_Erro = ex.Message
                Case "Detalhe 5"
                    Controle_Foco = Me.UC_Detalhes.Text_Detalhe5
                    Me.UC_Detalhes.Text_Detalhe5.Mensagem_Erro = ex.Message
                Case "Detalhe 6"
                    Controle_Foco = Me.UC_Detalhes.Text_Detalhe6
                    Me.UC_Detalhes.Text_Detalhe6.Mensagem_Erro = ex.Message
                Case "Detalhe 7"
                    Controle_Foco = Me.UC_Detalhes.Text_Detalhe7
                    Me.UC_Detalhes.Text_Detalhe7.Mensagem_Erro = ex.Message
                Case "Detalhe 8"
                    Controle_Foco = Me.UC_Detalhes.Text_Detalhe8
                    Me.UC_Detalhes.Text_Detalhe8.Mensagem_Erro = ex.Message
            End Select
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Mensagem = ex.Message
        End Try
        If e.Ocorreu_Erro Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Registro Não Gravado", Mensagem, , , , , Tamanhos_Dialogo_Modal.Media, , Controle_Foco)
        End If
    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button follows the dirty flag, enabled only while there are changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' A null or empty situation list skips this rule and goes straight to the unsaved-changes
        ' check. For example, three situations with none marked as concluded cancel the close and
        ' show the warning.
        If Not (Controlador.Controlador_Situacoes.Lista Is Nothing) Then
            If Controlador.Controlador_Situacoes.Lista.Count > 0 Then
                If Controlador.Controlador_Situacoes.Lista.Cast(Of Configuracoes_Ordem_Servico_Situacoes).Select(Function(Situacao) Situacao).Where(Function(Situacao) Situacao.Concluida = True).Count = 0 Then
                    e.Cancelar = True
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "É necessário que tenha pelo menos uma situação criada e marcada como concluída.", , , , , Tamanhos_Dialogo_Modal.Media, , B_Gravar)
                    Exit Sub
                End If
            End If
        End If
        ' The confirmation result is inverted into Cancelar, so the close goes ahead only when the
        ' checker confirms.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
    End Sub
    ''' <summary>
    ''' Responsável por definir o controle sobre o qual o foco deve ser setado, dependendo da aba
    ''' </summary>
    Private Sub Slider_Menu_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        ' The focus target is chosen per selected tab; if neither tab is selected, the previous
        ' target is kept.
        If Aba_Detalhes.IsSelected Then
            Slider_Menu.Objeto_Foco = Me.UC_Detalhes.Text_Detalhe1
        ElseIf Aba_Tipos_Situacoes.IsSelected Then
            Slider_Menu.Objeto_Foco = Me.UC_Listas.B_Adicionar_Tipo
        End If
    End Sub

    ''' <summary>
    ''' Responsável por incluir tela de Adicionar Situação
    ''' </summary>
    Public Sub Insere_Tela_Situacao()
        ' A new add screen is created on each call and keeps this screen as its parent so it can
        ' ask to be removed.
        _Tela_Adicionar_Situacao = New Tela_Movimento_Ordem_Servico_Configuracoes_Adicionar_Situacao()
        _Tela_Adicionar_Situacao.Tela_Pai = Me
        Modulo_Animacoes.Exibir_Tela(_Tela_Adicionar_Situacao, Tela_Raiz, Tela_Em_Si)
    End Sub

    ''' <summary>
    ''' Responsável por incluir tela de Adicionar Tipo
    ''' </summary>
    Public Sub Insere_Tela_Tipo()
        _Tela_Adicionar_Tipo = New Tela_Movimento_Ordem_Servico_Configuracoes_Adicionar_Tipo()
        _Tela_Adicionar_Tipo.Tela_Pai = Me
        Modulo_Animacoes.Exibir_Tela(_Tela_Adicionar_Tipo, Tela_Raiz, Tela_Em_Si)
    End Sub

    ''' <summary>
    ''' Responsável por remover tela de Adicionar Situação
    ''' </summary>
    Public Sub Remove_Tela_Situacao()
        ' The hide animation returns focus to the matching add button once it finishes, and the
        ' field is then cleared.
        Modulo_Animacoes.Ocultar_Tela(_Tela_Adicionar_Situacao, , , , Sub() UC_Listas.B_Adicionar_Situacao.Focus())
        _Tela_Adicionar_Situacao = Nothing
    End Sub

    ''' <summary>
    ''' Responsável por remover tela de Adicionar Tipo
    ''' </summary>
    Public Sub Remove_Tela_Tipo()
        Modulo_Animacoes.Ocultar_Tela(_Tela_Adicionar_Tipo, , , , Sub() UC_Listas.B_Adicionar_Tipo.Focus())
        _Tela_Adicionar_Tipo = Nothing
    End Sub

End Class
