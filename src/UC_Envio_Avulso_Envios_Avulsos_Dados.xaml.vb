' Provides the data-entry screen for one envio avulso record, opened from a
' UC_Envio_Avulso_Envios_Avulsos parent whose own Tela_Pai owns the Controlador and its current
' Linha. A dirty checker is started on first load and enables B_Gravar only while there are
' unsaved changes. Saving checks the user's permission, calls Gravar_Linha on the controller,
' restarts change tracking and writes a log entry. Voltar asks before discarding changes, then
' hides the screen, returns focus and asks the parent to reload its list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados.Util.Log

Public Class UC_Envio_Avulso_Envios_Avulsos_Dados

#Region "Atributos"

    Private _Tela_Pai As UC_Envio_Avulso_Envios_Avulsos
    Public Property Tela_Pai As UC_Envio_Avulso_Envios_Avulsos
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As UC_Envio_Avulso_Envios_Avulsos)
            _Tela_Pai = value
        End Set
    End Property

#Region "Dirty Checker"
    ''' <summary>
    ''' Declared WithEvents so DirtyChanged reaches the handler below; it is created on the first
    ''' Loaded and restarted after each successful save.
    ''' </summary>
    WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
#End Region

    ''' <summary>
    ''' Receives focus again once the screen has been hidden by Voltar.
    ''' </summary>
    Private _Retorno_Foco As System.Windows.Controls.Control

#End Region

#Region "Construtor da Classe"

    Sub New(ByVal Tela_Pai As UC_Envio_Avulso_Envios_Avulsos, ByVal Retorno_Foco As Control)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Add qualquer inicialização após a chamada InitializeComponent().
        _Retorno_Foco = Retorno_Foco
        Me.Tela_Pai = Tela_Pai

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Makes the dirty state drive the save button directly, so F2 only saves while something
        ' has changed.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Funções superiores"

    Private Sub UC_Envio_Avulso_Envios_Avulsos_Dados_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every branch leaves Handled False, so the key event keeps routing after F2 or Escape is
        ' acted on.
        e.Handled = False
        Select Case e.Key
            Case Key.F2
                'Gravar
                If Me.B_Gravar.IsEnabled Then
                    ' Focus moves to the button before saving, taking it off the field being
                    ' edited.
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                'Voltar
                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar.Focus()
                    Me.B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub UC_Envio_Avulso_Envios_Avulsos_Dados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so a later Loaded on the same
        ' control does not create a second dirty checker.
        Static Ja_Carregado As Boolean = False
        If Ja_Carregado Then
            Exit Sub
        End If
        Ja_Carregado = True
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Me.Tela_Raiz
        _DChecker.Start()
        ' Moves focus into the first focusable element of the screen.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

#Region "Métodos Click"

#Region "Gravar"
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Dim Controle_Foco As Control = B_Gravar
        Dim Msg As String = ""

        Try
            ' Ordem 0 marks a record not yet saved: it needs Lancar permission and logs
            ' "Lançou"/Incluir; any other value needs Alterar and logs "Alterou"/Alterar.
            Dim Ordem As Integer = Tela_Pai.Tela_Pai.Controlador.Linha.Ordem
            If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, _
                                                                             "Dados_Envio", _
                                                                             If(Ordem = 0, _
                                                                                S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Lancar, _
                                                                                S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), _
                                                                             Me.B_Gravar) Then

                ' Denial leaves Msg empty, so no dialog is shown from this method.
                e.Ocorreu_Erro = True
                Exit Sub

            End If

            Me.Tela_Pai.Tela_Pai.Controlador.Gravar_Linha()
            ' Change tracking restarts from the just-saved values.
            Me._DChecker.Start()

            Dim Mensagem_Log = (If(Ordem = 0, "Lançou ", "Alterou ") & "envio avulso para o destinatário " & Me.Tela_Pai.Tela_Pai.Controlador.Linha.Destinatario & " na data " & Me.Tela_Pai.Tela_Pai.Controlador.Linha.Data_Envio)
            Log.Escrever([Enum].Modulo.Movimentos, [Enum].Telas.Envio_Avulso, If(Ordem = 0, [Enum].Acao_INTERMEDIARIO.Incluir, [Enum].Acao_INTERMEDIARIO.Alterar), Mensagem_Log)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True
            Msg = ex.Message
            ' Field names other than these three leave focus on B_Gravar and show only the dialog.
            Select Case ex.Nome_Campo
                Case "Data"
                    Controle_Foco = Me.Data
                    Me.Data.Mensagem_Atencao = ex.Message
                Case "Modo de Envio"
                    Controle_Foco = Me.Modo_Envio
                    Me.Modo_Envio.Mensagem_Atencao = ex.Message
                Case "Número de Envio"
                    Controle_Foco = Me.Numero_Envio
                    Me.Numero_Envio.Mensagem_Atencao = ex.Message
                Case Else
                    ' Nenhuma Ação
            End Select

        Catch ex As Exception

            e.Ocorreu_Erro = True
            Msg = ex.Message

        End Try

        ' The dialog appears only when an exception supplied a message, and hands focus to
        ' Controle_Foco afterwards.
        If Msg <> "" Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", , Nothing, Controle_Foco)
        End If

    End Sub
#End Region

#Region "Voltar"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Declining the prompt keeps the screen open with its changes.
        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' Hides the screen over 300; the callback then restores focus and refreshes the parent's
        ' list.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                        _Retorno_Foco.Focus()
                                                                        Tela_Pai.Buscar_Envios_Avulsos()
                                                                    End Sub, False, Nothing)

    End Sub

#End Region

#End Region

End Class
