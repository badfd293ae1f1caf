' A WPF user control for viewing and editing the observation text of the parent screen's current
' movement line. The constructor picks which Movimento object to bind as DataContext. The first
' Loaded event then uses the movement configuration flags to decide whether the text box is
' editable, whether the append panel shows and whether the save button shows. It also starts a
' DirtyChecker that enables saving once Grid_Conteudo changes. Saving or leaving disposes the
' private context and hides the control, returning focus to Retorno_Foco.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Classes
Public Class UC_Movimento_Obs

    ''' <summary>
    ''' Created only in the Loaded handler; its DirtyChanged event is what toggles
    ''' B_Gravar.IsEnabled.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Private _Tela_Pai As ITela_Movimento
    Private _Observacao_Original As String
    Private _Configuracoes As IConfiguracoes_Movimento
    Private _Container As Grid
    Private _Container_Desabilitar As Grid
    Private _Retorno_Foco As Control

    ''' <summary>
    ''' Opened per control instance and disposed by both the save and the back paths, so an instance
    ''' cannot save again after it closes.
    ''' </summary>
    Private _Contexto As S9DbContext
    Private _Movimento As Movimento

    ''' <summary>
    ''' Grid que contém o conteúdo deste ítem.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Container As Grid
        Get
            Return _Container
        End Get
        Set(value As Grid)
            _Container = value
        End Set
    End Property

    Public Property Container_Desabilitar As Grid
        Get
            Return _Container_Desabilitar
        End Get
        Set(value As Grid)
            _Container_Desabilitar = value
        End Set
    End Property

    Public Property Retorno_Foco As Control
        Get
            Return _Retorno_Foco
        End Get
        Set(value As Control)
            _Retorno_Foco = value
        End Set
    End Property

    Sub New(ByVal Tela_Pai As ITela_Movimento)
        InitializeComponent()
        _Tela_Pai = Tela_Pai

        ' add any initialization after the InitializeComponent() call.
        _Contexto = S9DbContext.Conectar_S9_Real

        ' A positive Ordem means the line already exists in the database, so it is reloaded
        ' through this control's own context for SaveChanges to persist; otherwise the parent's
        ' line object itself is edited in place.
        If Tela_Pai.Controlador_Movimento.Linha.Ordem > 0 Then
            _Movimento = _Contexto.Set(Of Movimento).FirstOrDefault(Function(M) M.Ordem = Tela_Pai.Controlador_Movimento.Linha.Ordem)
        Else
            _Movimento = Tela_Pai.Controlador_Movimento.Linha
        End If
        DataContext = _Movimento
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Movimento_Obs_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key
            Case Key.F2
                e.Handled = True
                If B_Gravar.IsVisible AndAlso B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar_Click()
                End If

            Case Key.Escape
                e.Handled = True
                B_Voltar_Click()
        End Select

    End Sub


    ''' <summary>
    ''' Loaded can fire more than once for the same control; this flag keeps the setup and the
    ''' dirty-check baseline from being redone.
    ''' </summary>
    Dim iok As Boolean
    Private Sub UC_Movimento_Obs_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If iok Then Exit Sub
        iok = True

        Textbox_Texto.Focus()

        _Configuracoes = _Tela_Pai.Controlador_Movimento.Configuracoes_Movimento

        ' The checks run in order, so the first match wins: with both Somente_Adicionar and
        ' Livre_Edicao set, the text box is disabled; with no flag set, the XAML defaults stay
        ' untouched.
        If _Configuracoes.Texto_Adicional_Somente_Adicionar OrElse _Configuracoes.Texto_Adicional_Nao_Permitir Then
            Textbox_Texto.IsEnabled = False
        Else
            If _Configuracoes.Texto_Adicional_Livre_Edicao Then
                Textbox_Texto.IsEnabled = True
            End If
        End If

        If _Configuracoes.Texto_Adicional_Livre_Edicao OrElse _Configuracoes.Texto_Adicional_Nao_Permitir Then
            Grid_Adicionar_Texto.Visibility = System.Windows.Visibility.Collapsed
        Else
            If _Configuracoes.Texto_Adicional_Somente_Adicionar Then
                Grid_Adicionar_Texto.Visibility = System.Windows.Visibility.Visible
            End If
        End If

        ' The save button is collapsed only when neither editing mode is on and Nao_Permitir is
        ' set.
        If _Configuracoes.Texto_Adicional_Livre_Edicao OrElse _Configuracoes.Texto_Adicional_Somente_Adicionar Then
            B_Gravar.Visibility = System.Windows.Visibility.Visible
        Else
            If _Configuracoes.Texto_Adicional_Nao_Permitir Then
                B_Gravar.Visibility = System.Windows.Visibility.Collapsed
            End If
        End If

        ' Started after the flags are applied, so the current contents of Grid_Conteudo become the
        ' clean baseline.
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Conteudo
        _DChecker.Start()

        _Observacao_Original = Textbox_Texto.Text

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' A False result means the user chose to stay with unsaved changes, so nothing is disposed
        ' or hidden.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar,
                                                      "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        _Contexto.Dispose()

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Function() Retorno_Foco.Focus(), False, Nothing)

    End Sub

    Private Sub B_Gravar_Click() Handles B_Gravar.Click

        _Contexto.SaveChanges()

        _Tela_Pai.Controlador_Movimento.Desabilita_Verificador_Movimento_Alterado = True
        ' The saved text is copied back to the parent's line while
        ' Desabilita_Verificador_Movimento_Alterado is True, and the flag is cleared right after.
        _Tela_Pai.Controlador_Movimento.Linha.Observacao = _Movimento.Observacao
        _Tela_Pai.Controlador_Movimento.Desabilita_Verificador_Movimento_Alterado = False

        _Contexto.Dispose()

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Function() Retorno_Foco.Focus(), False, Nothing)

    End Sub

    Private Sub B_Adicionar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar.Click

        Adiciona_Nova_Observacao()

        ' Focus moves to the save button so the appended entry can be confirmed next.
        B_Gravar.Focus()

    End Sub

    Private Sub Adiciona_Nova_Observacao()
        ' An empty input adds nothing, not even a timestamp line.
        If String.IsNullOrEmpty(Texto_Adicionar.Text) Then Exit Sub

        ' The timestamp comes from the database server through MSSQL_GetDate rather than the local
        ' clock.
        Dim Data_Texto As String = String.Format("{0:dd/MM/yyy HH:mm}", _Contexto.MSSQL_GetDate)

        Dim Novo_Texto As String
        Novo_Texto = String.Concat(
            Environment.NewLine,
            "(", Data_Texto, ") - ", S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Codigo.ToString,
            " ",
            S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido, " - ", Texto_Adicionar.Text
            )

        ' Each entry is appended on a new line as "(date time) - code nickname - text", never
        ' replacing earlier text; it is persisted only when B_Gravar saves.
        _Movimento.Observacao &= Novo_Texto

        Texto_Adicionar.Text = ""

    End Sub
End Class
