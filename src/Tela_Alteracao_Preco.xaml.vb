' Runs a price-change screen whose filter and general panels share one controller as their data
' context, and a dirty checker that turns the save button on and off. F2, F5 and Escape call the
' same routines as the save, clear and close buttons. Saving awaits the controller, and the
' controller's detail event then reports the counts of updated prices. That handler hides the
' waiting spinner, opens a result dialog and writes two log entries. Closing that dialog clears
' the screen and restarts change tracking.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_DirtyChecker

Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Classes.Posseiros

Partial Public Class Tela_Alteracao_Preco
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    'Declarações Diversas
    Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Alteracao_Preco

    ''' <summary>
    ''' Declared WithEvents so the Efetivar_Precos_Detalhe handler below receives the controller's
    ''' save results.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Alteracao_Preco
    Private _UC_Alteracao_Preco_Geral As UC_Alteracao_Preco_Geral
    Private _UC_Alteracao_Preco_Filtros As UC_Alteracao_Preco_Filtros

    Private _Espera_Circular_Pesquisa As Espera_Circular
    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' Kept in a WithEvents field so that closing the result dialog reaches the Dialogo_Concluido
    ''' handler.
    ''' </summary>
    Private WithEvents _Dialogo_Efetivacao As Dialogo

    Public ReadOnly Property UC_Geral As UC_Alteracao_Preco_Geral
        Get
            ' Reads the panel from the Aba_Geral tab, not from the field filled by Slider_Menu in
            ' the constructor.
            UC_Geral = Aba_Geral.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Filtros As UC_Alteracao_Preco_Filtros
        Get
            UC_Filtros = Aba_Filtros.UserControl
        End Get
    End Property

    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    Public ReadOnly Property Controlador As Classe_Alteracao_Preco
        Get
            ' Created lazily on first access, so the DataContext assignment in the constructor is
            ' what normally creates it.
            If _Controlador Is Nothing Then _Controlador = New Classe_Alteracao_Preco
            Return _Controlador
        End Get
    End Property

    Public Sub New()

        InitializeComponent()

        ' Each panel is fetched from the slider menu and given this screen as Tela_Pai before the
        ' data context is set.
        _UC_Alteracao_Preco_Filtros = Slider_Menu.Retorna_UserControl(Of UC_Alteracao_Preco_Filtros)()
        _UC_Alteracao_Preco_Filtros.Tela_Pai = Me

        _UC_Alteracao_Preco_Geral = Slider_Menu.Retorna_UserControl(Of UC_Alteracao_Preco_Geral)()
        _UC_Alteracao_Preco_Geral.Tela_Pai = Me

        Me.DataContext = Controlador
        _DChecker = New DirtyChecker
        _DChecker.Container = Me
        ' Tracking starts only after the DataContext is bound, so the loaded data is the starting
        ' state.
        _DChecker.Start()

    End Sub

#Region "Eventos Globais"

    Private Sub Tela_Alteracao_Preco_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Static locals in an instance method live per instance, so focus is set only on this
        ' screen's first Loaded event.
        Static Vezes As Boolean = False

        If Vezes Then Exit Sub
        Vezes = True

        UC_Geral.Combo_Tabela_Preco.Focus()

    End Sub

    Private Sub Tela_Alteracao_Preco_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front, and Case Else resets it so that unlisted keys still reach other
        ' controls.
        e.Handled = True

        Select Case e.Key

            Case Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2

                ' Shortcuts respect the buttons' enabled state, so F2 does nothing while there are
                ' no changes to save.
                If B_Gravar_Alteracoes.IsEnabled Then B_Gravar_Alteracoes_Click()

            Case Key.F5

                If B_Limpar_Alteracoes.IsEnabled Then B_Limpar_Alteracoes_Click()

            Case Key.Escape

                If Botoes_Controle_Tela.IsEnabled Then
                    ' The screen closes only when the dirty checker's confirmation returns True.
                    If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Alteracoes, , False) Then
                        Me.Fechar()
                    End If
                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

#Region "Outros Métodos da Tela"

    Private Sub B_Limpar_Alteracoes_Click() Handles B_Limpar_Alteracoes.Click

        'Se o usuário tem alterações não gravadas a guardar -> pergunta se quer realmente sair
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Alteracoes, , False) = False Then Exit Sub

        Slider_Menu.Seleciona_UserControl(Of UC_Alteracao_Preco_Geral)(Nothing)
        _UC_Alteracao_Preco_Geral.Combo_Tabela_Preco.Focus()

        ' The checker is paused while the data and error messages are cleared, and Start
        ' afterwards resumes tracking from the cleared state.
        _DChecker.Pausado = True

        Funcoes.Limpa_Mensagens_Erro(Me)

        Controlador.Limpa_Dados()

        ' Hides the product grid until new data is loaded.
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(_UC_Alteracao_Preco_Geral.DataGrid_Produtos, Visibility.Collapsed)

        _DChecker.Start()

    End Sub

    Private Sub B_Gravar_Alteracoes_Click() Handles B_Gravar_Alteracoes.Click

        Efetivar_Precos()

    End Sub

#End Region

#Region "Métodos Assíncronos"

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        'Se o usuário tem alterações não gravadas a guardar -> pergunta se quer realmente sair
        e.Cancelar = (_DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Alteracoes, , False) = False)

    End Sub

    ''' <summary>
    ''' Async Sub, so callers do not wait; the outcome is shown by the Efetivar_Precos_Detalhe
    ''' handler.
    ''' </summary>
    Private Async Sub Efetivar_Precos()

        Await Controlador.Efetivar_Precos()

    End Sub

#End Region

#Region "Esperas Circulares"

    Public Sub Insere_Espera_Circular()

        ' A new spinner is created on each call, and Remove_Espera_Circular hides the most recent
        ' one, so it must follow an insert.
        _Espera_Circular_Pesquisa = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Pesquisa, Tela_Raiz, Tela_Em_Si)

    End Sub

    Public Sub Remove_Espera_Circular(Optional CallBack As Animacoes.Opacidade_CallBack = Nothing)

        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Pesquisa, , , , CallBack)

    End Sub

#End Region

#Region "Eventos de Controles"

    Private Sub _Dialogo_Efetivacao_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Efetivacao.Dialogo_Concluido
        B_Limpar_Alteracoes_Click()

        _DChecker.Start()

        _UC_Alteracao_Preco_Geral.Combo_Tabela_Preco.Focus()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled exactly while the checker reports unsaved changes.
        B_Gravar_Alteracoes.IsEnabled = e.Dirty
    End Sub

#End Region

    Private Sub _Controlador_Efetivar_Precos_Detalhe(Qtde_Tabela As Long, Qtde_Tabela2 As Long) Handles _Controlador.Efetivar_Precos_Detalhe

        ' Example: Qtde_Tabela = 3 yields "3 preço(s) atualizado(s) na Tabela " plus the first
        ' table's name and a period.
        Dim Msg As String = Qtde_Tabela & " preço(s) atualizado(s) na Tabela " & Controlador.Controlador_Lista_Produtos.Retorna_Nome_Tabela_Preco(Controlador.Controlador_Filtro.Ordem_Tabela_Preco1) & "."

        ' The second line is added when the second table's order is nonzero, which VB treats as
        ' True.
        If Controlador.Controlador_Filtro.Ordem_Tabela_Preco2 Then
            Msg &= vbNewLine & Qtde_Tabela2 & " preço(s) atualizado(s) na Tabela " & Controlador.Controlador_Lista_Produtos.Retorna_Nome_Tabela_Preco(Controlador.Controlador_Filtro.Ordem_Tabela_Preco2) & "."
        End If

        ' The dialog is built in the callback, so it appears only after the spinner has faded out.
        Remove_Espera_Circular(Sub()

                                   _Dialogo_Efetivacao = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Msg:=Msg, Container:=B_Gravar_Alteracoes)

                               End Sub)

        ' This log is written only when the current branch has Gravar_Log set, whereas the
        ' Log.Escrever entry below is always written.
        If Ambiente.Filial_Atual.Instancia.Gravar_Log Then Grava_Log("Gravou / Alterou registro(s)", Funcoes_Util_Dados.Tipo_Log.Gravou_Alterou, Msg)

        Dim Detalhe As String = "Alterou preços, tabela(s): " & UC_Geral.TextBlock_Nome_Tabela1.Text & " " & UC_Geral.TextBlock_Nome_Tabela2.Text
        Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.POSSEIRO, S9_Classe_Dados.Util.Log.Enum.Telas.CADASTRO_ALTERACAO_PRECO, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.DEFAULT, Detalhe)

    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, Optional Detalhe_String As String = "")

        ' The module, screen, normal level and current branch order are fixed here, so callers
        ' pass only the description, type and detail.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Posseiro, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, 0, 0, Detalhe_String, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

End Class
