' Docked WPF screen for editing the current computer's printer configuration, with the controller
' also serving as its data context. On first load it asks the controller to find the record
' matching this machine's name and MAC address, then starts a dirty checker over the root
' container; the checker's state enables or disables the save button. Saving goes through the
' controller, and both validation and general exceptions end in one modal dialog that focuses a
' chosen control. Closing waits on confirmation when changes exist, and F1, F2 and Escape map to
' help, save and close.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Configuracao_Impressoras
    Inherits JaltaRioTela_Acoplavel

    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Sem_log

    Private _Controlador As Classe_Configuracao_Impressoras

    Private WithEvents _DChecker As DirtyChecker

    Public Sub New()
        InitializeComponent()
        _Controlador = New Classe_Configuracao_Impressoras()
        Me.DataContext = _Controlador
    End Sub

#Region "[B] Botões"

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Starts as failed so that only reaching the end of the Try reports success to the save
        ' button.
        e.Ocorreu_Erro = True
        Dim control As Object = B_Gravar
        Dim msg As String = ""
        Try
            _Controlador.Gravar_Linha()
            e.Ocorreu_Erro = False
            ' After a successful save, focus moves to the ticket combobox and the dirty checker is
            ' started again, as in Loaded.
            Combobox_Impressoras_Ticket_Orcamento.Focus()
            _DChecker.Start()
        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' Only the "Ticket Cópia" field gets its own message and target control; any other
            ' field name leaves msg empty and the dialog anchored at B_Gravar.
            Select Case ex.Nome_Campo
                Case "Ticket Cópia"
                    msg = Ambiente.Sistema.Mensagem_Padrao_Para_Corporate
                    Me.Combobox_Impressoras_Ticket_Copia.Mensagem_Erro = msg
                    control = Me.Combobox_Impressoras_Ticket_Copia
            End Select
            GoTo MOSTRA_ERRO

        Catch excecao As Exception
            msg = excecao.Message
            GoTo MOSTRA_ERRO
        End Try
        Exit Sub
' Both catch blocks jump here, while the successful path leaves through Exit Sub before reaching
' it.
MOSTRA_ERRO:
        Dialogo.Exibir(Tela_Raiz, Tela_em_Si,
            "Atenção",
            msg, Nothing, Nothing, False,
            "", Tamanhos_Dialogo_Modal.Medio,
            Nothing, control, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub


    Private Sub Tela_Configuracao_Impressoras_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and Case Else clears the flag so unlisted keys keep
        ' routing normally.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F2
                ' F2 saves only while the button is enabled, which DirtyChanged ties to the
                ' checker's dirty state.
                If Me.B_Gravar.IsEnabled Then
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                If Me.Botoes_Controle_Tela.IsEnabled Then
                    Me.Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "[E] Eventos"

    Private _Load_Ja_Chamado As Boolean

    Private Sub Tela_Configuracao_Impressoras_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF can raise Loaded more than once for the same element, so this flag limits the lookup
        ' and checker setup to the first time.
        If Me._Load_Ja_Chamado Then
            Return
        End If
        Me._Load_Ja_Chamado = True
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))
        Dim ComputerName As String = Ambiente.Computador_Atual.Nome
        Dim MacAddress As String = Ambiente.Computador_Atual.MAC_Address
        ' The lookup runs before the checker is created and started, so the loaded record is in
        ' place when tracking begins.
        _Controlador.Acha1(Function(X) X.Nome_Computador = ComputerName And X.MAC = MacAddress, Nothing, True)
        _DChecker = New DirtyChecker
        _DChecker.Container = Me.Tela_Raiz
        _DChecker.Start()
    End Sub


#End Region

#Region "[D] Dirty"

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Cabeçalho"

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' When the confirmation returns False, Cancelar is set and the screen stays open.
        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            e.Cancelar = True
            Exit Sub
        End If
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Double clicks on the header controls are swallowed here before they reach them.
        e.Handled = True
    End Sub


#End Region

#Region "Ajuda"

    Private _Ajuda As Ajuda_Configuracao_Impressoras

    Private Sub B_Ajuda_Config_Impressoras_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Config_Impressoras.MouseUp
        ' A new help popup is created only when none exists or the previous one is closed, so
        ' repeated clicks do not open extra popups.
        If Me._Ajuda Is Nothing OrElse Me._Ajuda.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Me._Ajuda = New Ajuda_Configuracao_Impressoras()
            Me._Ajuda.Mostrar(Me, B_Ajuda_Config_Impressoras, Nothing)
        End If
    End Sub

#End Region

End Class
