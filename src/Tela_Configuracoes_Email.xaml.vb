' A WPF edit screen for e-mail server configuration records, bound to a Classe_Configuracoes_Email
' controller whose current row (Linha) holds the record being edited. The fields are split over
' four user controls taken from Slider_Menu, and a DirtyChecker watching Grid_Host enables the
' save button and guards every way out (back, close, side-list move, new) with a discard
' confirmation. Saving checks permission, encrypts the password boxes into the row, calls
' Gravar_Linha, logs and raises Gravar_Servidor; validation exceptions are mapped back to the tab
' and control to focus. The screen runs either under a search screen, where Configura(Tela_Busca)
' hands it the search screen's controller, or embedded through Exibir_Sem_Tela_Busca, and either
' way Configura must run before the user controls are touched. A test e-mail is sent on a worker
' thread, and the controller's completion event is marshalled back to the dispatcher.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Seguranca
Imports S9_Recursos.Ambiente_Icones
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Arquivos_Ajuda
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Partial Public Class Tela_Configuracoes_Email
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Identifies this screen to the help file (F1) and to both the simple and the detailed log.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Configuracao_Servidor_Email

    ''' <summary>
    ''' The four tab controls stay Nothing until Configura fetches them from Slider_Menu, so Loaded,
    ''' save and Novo depend on Configura having run first.
    ''' </summary>
    Private WithEvents _UC_Geral As UC_Configuracoes_Email_Geral
    Private WithEvents _UC_Autenticacao As UC_Configuracoes_Email_Autenticacao
    Private WithEvents _UC_Avancado As UC_Configuracoes_Email_Avancado
    Private WithEvents _UC_Firewall As UC_Configuracoes_Email_Firewall
    ''' <summary>
    ''' Default controller for embedded use; Configura(Tela_Busca) replaces it with the search
    ''' screen's controller, so both screens then share the same row.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Configuracoes_Email
    Private WithEvents _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Configuracoes_Email, Configuracoes_Email, Classe_Configuracoes_Email, Tela_Configuracoes_Email)
    Private WithEvents _DChecker As New DirtyChecker
    ''' <summary>
    ''' Held WithEvents so that each new dialog assigned here is wired to
    ''' _Dialogo_Testar_Configuracao_Dialogo_Concluido.
    ''' </summary>
    Private WithEvents _Dialogo_Testar_Configuracao As S9_Funcoes.Dialogo
    ''' <summary>
    ''' Kept so the test-completion handler can hide the spinner; it is reset to Nothing once hiding
    ''' is queued.
    ''' </summary>
    Private _Espera_Circular_Envio_Email As S9_Funcoes.Espera_Circular

    Private _Gravar_Fecha As Boolean = False
    ''' <summary>
    ''' True only in embedded mode; back and close then leave removing the screen to the host
    ''' instead of the search screen, and Novo works without a search screen.
    ''' </summary>
    Public Property Abriu_Sem_Tela_Busca As Boolean = False
    Public Property Pode_Gravar_Layout As Boolean = True

    ''' <summary>
    ''' Raised only after a successful save, carrying the saved row.
    ''' </summary>
    Public Event Gravar_Servidor(ByVal Servidor As Configuracoes_Email)
    ''' <summary>
    ''' Raised whenever the user confirms closing, embedded or not.
    ''' </summary>
    Public Event Fechou_Tela()

    Public ReadOnly Property Controlador As Classe_Configuracoes_Email
        Get
            Return _Controlador
        End Get
    End Property

    Public ReadOnly Property Tela_Busca() As Tela_Busca_Simples(Of S9DbContext, Configuracoes_Email, Configuracoes_Email, Classe_Configuracoes_Email, Tela_Configuracoes_Email)
        Get
            Return _Tela_Busca
        End Get
    End Property

    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        _DChecker.Container = Grid_Host

    End Sub

#Region "Funcionamento Interno da Tela"
    Private _loaded As Boolean
    Private Sub Tela_Configuracoes_Email_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded fires again each time the element re-enters the visual tree; the flag keeps the
        ' checker from restarting and focus from jumping on later loads.
        If _loaded Then Exit Sub

        _loaded = True

        ' Start is re-run here and after each save, delete and new record.
        _DChecker.Start()

        ' Corporate mode opens on the configuration name field of the general tab; otherwise only
        ' the back button gets focus.
        If Seguranca.Habilita_Corporate Then
            _UC_Geral.Configuracao.Focus()
        Else
            B_Voltar.Focus()
        End If

    End Sub

    Private Sub Tela_Configuracoes_Email_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; the Case Else undoes it so keys without a shortcut keep
        ' routing.
        e.Handled = True
        Select Case e.Key
            ' Each shortcut acts only while its button is enabled, so keyboard and mouse obey the
            ' same state.
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    ' Escape goes through the control bar's close rather than through
                    ' B_Voltar_Click.
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Key.F11
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then
                    B_Novo.Focus()
                    B_Novo_Click()
                End If
            Case Key.F9
                If B_Testar_Configuracao.IsEnabled Then
                    B_Testar_Configuracao.Focus()
                    B_Testar_Configuracao_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

#Region "Rotinas de Seguranca"

#End Region

#Region "Funções do Formulário"
    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled exactly while the checker reports unsaved changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells the save button that saving failed; every failure path below
    ''' sets it before the error dialog.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' The permission asked depends on the row: Ordem 0 is a record not yet saved, so it needs
        ' Inserir; any saved record (for example Ordem 7) needs Alterar.
        If Not Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Configuracoes_Servidor_Email", If(Controlador.Linha.Ordem = 0, Classe_Segurancas.Tipo_Funcao.Inserir, Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        ' Password boxes are not bound to the row, so their text is copied in here; blank or
        ' whitespace-only input is stored as an empty string, anything else is stored encrypted.
        If String.IsNullOrWhiteSpace(_UC_Firewall.Senha_Autenticacao_Firewall.Password) Then
            Controlador.Linha.Firewall_Senha = ""
        Else
            Controlador.Linha.Firewall_Senha = JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Criptografa_Texto2(_UC_Firewall.Senha_Autenticacao_Firewall.Password)
        End If

        If String.IsNullOrWhiteSpace(_UC_Autenticacao.Senha_Autenticacao_Servidor.Password) Then
            Controlador.Linha.Senha = ""
        Else
            Controlador.Linha.Senha = JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Criptografa_Texto2(_UC_Autenticacao.Senha_Autenticacao_Servidor.Password)
        End If

        ' Defaults used when the failure names no known field: focus the save button and show the
        ' general tab.
        Dim Controle_para_Focar As Control = B_Gravar
        Dim UserControl_Controle As UserControl = _UC_Geral

        Dim mensagem_erro As String = String.Empty
        Try
            ' Detailed logging covers only edits of saved records with the branch option on; old
            ' values must be captured before Gravar_Linha overwrites them.
            Dim Log_Detalhado_ligado As Boolean = Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0
            Dim Registro_Log_Detalhado As New Log_Detalhado
            If Log_Detalhado_ligado Then Registro_Log_Detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)

            ' The log entry is written only after Gravar_Linha succeeds, so a new record is logged
            ' with the Ordem it received.
            Dim Registro_Novo As Boolean = Controlador.Linha.Ordem = 0

            ' Blank required fields surface from here as Campo_Obrigatorio_Branco, handled in the
            ' first Catch.
            Controlador.Gravar_Linha()

            ' Identifier has the form Ordem, " - ", Nome; a new record is logged with the Ordem it
            ' just received.
            Dim Identificador_Local As String = Controlador.Linha.Ordem & " - " & Controlador.Linha.Nome
            If Registro_Novo Then
                Grava_Log("Gravou novo registro: " & Identificador_Local, Tipo_Log.Gravar)
            Else
                Grava_Log("Alterou registro: " & Identificador_Local, Tipo_Log.Alterar)
            End If

            ' Restarting after the save leaves the checker with nothing to report, which disables
            ' the save button through DirtyChanged.
            _DChecker.Start()

            B_Novo.Focus()

            RaiseEvent Gravar_Servidor(Controlador.Linha)

            ' Only these eight fields are compared; the passwords are not part of the detailed
            ' log.
            If Log_Detalhado_ligado Then
                Dim Valores_Comparar_Log As New List(Of Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                Valores_Comparar_Log.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})
                Valores_Comparar_Log.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Configuracao", .Nome_Campo_Apresentar = "Configuração"})
                Valores_Comparar_Log.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Email", .Nome_Campo_Apresentar = "Email"})
                Valores_Comparar_Log.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Servidor", .Nome_Campo_Apresentar = "Servidor"})
                Valores_Comparar_Log.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Porta", .Nome_Campo_Apresentar = "Porta"})
                Valores_Comparar_Log.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Usuario", .Nome_Campo_Apresentar = "Usuário"})
                Valores_Comparar_Log.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Autenticacao", .Nome_Campo_Apresentar = "Autenticação"})
                Valores_Comparar_Log.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "SSL", .Nome_Campo_Apresentar = "SSL"})

                Registro_Log_Detalhado.Gravar_Log_Detalhado(Modulo_Log.Configuracoes, Tela_Enum, Valores_Comparar_Log, " Registro " & Controlador.Linha.Nome)
            End If

            ' Leaving here skips the error dialog at the end, which is reached only after one of
            ' the Catch blocks.
            Exit Sub
        Catch erro_validacao As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            mensagem_erro = erro_validacao.Message

            ' Maps the field named in the exception to the control to focus and the tab that holds
            ' it, e.g. "Usuário_Firewall" goes to the firewall tab's user field. "Servidor" and
            ' "Porta" point at the firewall tab, not the SMTP server; the two password cases only
            ' move focus and set no inline message. Any other name keeps the defaults.
            Select Case erro_validacao.Nome_Campo
                Case "Nome da Configuração"
                    Controle_para_Focar = _UC_Geral.Configuracao
                    _UC_Geral.Configuracao.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Geral
                Case "Servidor para envio (SMTP)"
                    Controle_para_Focar = _UC_Geral.Servidor_SMTP
                    _UC_Geral.Servidor_SMTP.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Geral
                Case "Nome"
                    Controle_para_Focar = _UC_Geral.Nome
                    _UC_Geral.Nome.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Geral
                Case "E-mail para Resposta"
                    Controle_para_Focar = _UC_Geral.Email_Resposta
                    _UC_Geral.Email_Resposta.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Geral
                Case "Tipo_Autenticacao"
                    Controle_para_Focar = _UC_Autenticacao.Tipo
                    _UC_Autenticacao.Tipo.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Autenticacao
                Case "Usuário"
                    Controle_para_Focar = _UC_Autenticacao.Usuario
                    _UC_Autenticacao.Usuario.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Autenticacao
                Case "Senha"
                    Controle_para_Focar = _UC_Autenticacao.Senha_Autenticacao_Servidor
                    UserControl_Controle = _UC_Autenticacao
                Case "Tipo_Firewall"
                    Controle_para_Focar = _UC_Firewall.Tipo
                    _UC_Firewall.Tipo.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Firewall
                Case "Servidor"
                    Controle_para_Focar = _UC_Firewall.Servidor
                    _UC_Firewall.Servidor.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Firewall
                Case "Porta"
                    Controle_para_Focar = _UC_Firewall.Porta
                    _UC_Firewall.Porta.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Firewall
                Case "Usuário_Firewall"
                    Controle_para_Focar = _UC_Firewall.Usuario
                    _UC_Firewall.Usuario.Mensagem_Erro = erro_validacao.Message
                    UserControl_Controle = _UC_Firewall
                Case "Senha_Firewall"
                    Controle_para_Focar = _UC_Firewall.Senha_Autenticacao_Firewall
                    UserControl_Controle = _UC_Firewall
            End Select

        Catch ex As Exception
            ' Any other failure shows its message and uses the default focus target.
            e.Ocorreu_Erro = True
            mensagem_erro = ex.Message
        End Try

        ' When the dialog closes, its callback switches Slider_Menu to the chosen tab and then
        ' focuses the chosen control.
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", mensagem_erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Sub() Slider_Menu.Seleciona_UserControl(Of UserControl)(UserControl_Controle, Controle_para_Focar), "", TextAlignment.Center, False, True, False)

    End Sub
#End Region

#Region "Botões Gerais"

    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' True makes Novo ask before discarding unsaved changes.
        Novo(True)
    End Sub

    Private Sub B_Apagar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click
        ' Deletion is not done here: after the permission check it continues in
        ' OnDialogoApagarConcluido once the user answers.
        If Not Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Configuracoes_Servidor_Email", Classe_Segurancas.Tipo_Funcao.Apagar, B_Apagar, "", True) Then Exit Sub

        ' "Não" is the default button, so confirming the delete takes a deliberate choice.
        Dim DLG As New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, False, "", True, False)

        'Adicionando o Evento manualmente
        AddHandler DLG.Dialogo_Concluido, New S9_Funcoes.Dialogo.Dialogo_ConcluidoEventHandler(AddressOf OnDialogoApagarConcluido)
    End Sub

    Private Sub OnDialogoApagarConcluido(ByVal d As S9_Funcoes.Dialogo, ByVal args As S9_Funcoes.Dialogo_Concluido_EventArgs)
        ' Only "Não" cancels; any other answer goes on to delete.
        If d.Botao_Selecionado = "Não" Then
            B_Apagar.Focus()
            Exit Sub
        End If

        Try
            ' The identifier is built before Apagar_Linha so the log text names the record that
            ' was removed.
            Dim Identificador_Local As String = Controlador.Linha.Ordem & " - " & Controlador.Linha.Nome
            Controlador.Apagar_Linha()
            Grava_Log("Apagou registro: " & Identificador_Local, Tipo_Log.Apagar)

            ' The checker is restarted before B_Novo_Click, whose Novo(True) call consults it
            ' before clearing the screen.
            _DChecker.Start()

            B_Novo_Click()
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
            ' Each failure type returns focus differently: an insertion failure goes to the back
            ' button, a deletion failure shows its general message and goes back to the delete
            ' button.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        ' If the user keeps his changes the method returns with the screen still enabled, which
        ' Efetuar_Voltar relies on.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Me.IsEnabled = False

        ' Under a search screen the screen is removed here; embedded, it stays disabled until the
        ' host calls Efetuar_Voltar.
        If Not Abriu_Sem_Tela_Busca Then Tela_Busca.Remove_Tela()
    End Sub

    ''' <summary>
    ''' A host that opened the screen over itself (Exibir_Sem_Tela_Busca) takes it away on going back, once the back
    ''' button let it go (it stays enabled when the user chose to keep his changes).
    ''' </summary>
    Public Sub Efetuar_Voltar()
        ' An enabled screen means the back action was refused or never happened, so nothing is
        ' hidden.
        If Me.IsEnabled Then Exit Sub
        Ocultar_TelaFilha(Me, 300, 0,, S9_Funcoes.Animacoes.Tipo_Animacao.RemoveUsingLayout)
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        Dim Confirmou As Boolean = _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        With e
            ' Closing goes ahead only when the user confirmed and a search screen is present;
            ' embedded, it is always cancelled and the host removes the screen after Fechou_Tela.
            .Cancelar = Not (Confirmou AndAlso Not Abriu_Sem_Tela_Busca)
        End With
        If Confirmou Then RaiseEvent Fechou_Tela()
    End Sub

#End Region

#Region "Busca Lateral"

    Private Sub Busca_Lateral_Preparando_Para_Mover(ByVal sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        ' A refused confirmation cancels the move; an accepted one pauses the checker so loading
        ' the next record is not counted as an edit.
        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        If Not e.Cancelar_Mover Then _DChecker.Pausado = True
    End Sub

    Private Sub Busca_Lateral_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' SelectedIndex is -1 when the list is cleared, as Novo does through Busca_Lateral.Limpar,
        ' and nothing is loaded then.
        If Busca_Lateral.SelectedIndex <> -1 Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

            'Esta rotina evita que a rotina do slider seja executada duplicada
            If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Configuracoes_Email).Ordem Then Exit Sub

            ' Loads the selected record by its Ordem without going back to the first tab.
            Editar(CType(Busca_Lateral.SelectedItem, Configuracoes_Email).Ordem, False, 0, True)
            Limpa_Mensagens_Erro(Me)

            ' No removed items means this is the first selection in the list, so focus is moved
            ' into the form.
            If e.RemovedItems.Count = 0 Then
                Setar_Foco(CType(Busca_Lateral.SelectedItem, Configuracoes_Email).Ordem, False)
            End If
        End If
    End Sub

    Private Sub B_Testar_Configuracao_Click() Handles B_Testar_Configuracao.Click
        ' The test needs a saved record; it uses the row as it stands, unsaved edits included.
        If Controlador.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma configuração antes.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Assigning the WithEvents field hooks its completion handler; nothing is sent until the
        ' user picks "Enviar E-mail".
        _Dialogo_Testar_Configuracao = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Testar Configuração", "Será enviado um e-mail para testar se a configuração está correta. " & vbNewLine & "Após o teste, grave sua configuração." & vbNewLine & "Configuração utilizada: " & Controlador.Linha.Nome, {"Enviar E-mail", "Cancelar"}, {"Estilo_Botao_Gravar", "Estilo_Botao_Busca"}, False, "Cancelar", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, B_Testar_Configuracao, False, "", True, False)
    End Sub

    Private Async Sub _Dialogo_Testar_Configuracao_Dialogo_Concluido(ByVal Dialogo As S9_Funcoes.Dialogo, ByVal e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Testar_Configuracao.Dialogo_Concluido
        ' Any other answer, including "Cancelar", leaves without sending.
        If Dialogo.Botao_Selecionado <> "Enviar E-mail" Then Exit Sub

        ' The spinner is shown on the UI thread before the worker starts.
        _Espera_Circular_Envio_Email = S9_Funcoes.Espera_Circular.Mostrar(Tela_Em_Si, True, , , 200, 0, , 80, 80, , 3, 15, "Estilo_Barras_Espera_Circular", , "Estilo_Espera_Circular_Borda")
        ' Awaiting only frees the UI thread; the result arrives through
        ' Processo_Concluido_Email_Teste, not from this call.
        Await Task.Run(AddressOf SendTestEmail)

    End Sub

    Private Sub SendTestEmail()
        ' Runs on a thread-pool thread, so the row is read off the UI thread.
        Controlador.Enviar_Email_Teste("Este é um email de teste da configuração." & vbNewLine & "Configuração utilizada: " & Controlador.Linha.Configuracao)
    End Sub

    ''' <summary>
    ''' May run off the UI thread, which is why all UI work below goes through the Dispatcher; a
    ''' Nothing Erro means the e-mail went out.
    ''' </summary>
    Private Sub _Controlador_Processo_Concluido_Email_Teste(ByVal Erro As System.Exception) Handles _Controlador.Processo_Concluido_Email_Teste

        Dim Mensagem As String = ""
        If Erro IsNot Nothing Then
            Mensagem = Erro.Message
        Else
            Mensagem = "O e-mail de teste foi enviado normalmente e a configuração está correta. Não esqueça de grava-la."
        End If

        'Este dispatcher foi utilizado para se fechar na janela principal
        'Conforme o tempo do e-mail e o tempo necessário para se mostrar
        'umas tela, ele fechava antes mesmo de ser exibido.
        Dispatcher.BeginInvoke(Sub()
                                   Ocultar_Tela(_Espera_Circular_Envio_Email, 300, 0, True,
                                                Sub()
                                                    ' Focus goes back to the test button after an error
                                                    ' and to B_Novo after success.
                                                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, If(Erro IsNot Nothing, B_Testar_Configuracao, B_Novo), Nothing, "", TextAlignment.Center, False, True, False)
                                                End Sub, False, Nothing)
                                   _Espera_Circular_Envio_Email = Nothing
                               End Sub, DispatcherPriority.Background)
    End Sub

#End Region

    Public Sub Configura(ByVal Tela_Busca As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        ' Adopting the search screen's controller must happen before Configura sets DataContext,
        ' or the bindings would use the default controller.
        _Tela_Busca = Tela_Busca
        _Controlador = _Tela_Busca.Controlador

        Configura()
    End Sub

    ''' <summary>
    ''' Fetches the four tab controls, gives each this screen as parent, restarts the checker and
    ''' binds the screen to the controller last.
    ''' </summary>
    Public Sub Configura()
        _UC_Geral = Slider_Menu.Retorna_UserControl(Of UC_Configuracoes_Email_Geral)()
        _UC_Geral.Tela_Pai = Me

        _UC_Autenticacao = Slider_Menu.Retorna_UserControl(Of UC_Configuracoes_Email_Autenticacao)()
        _UC_Autenticacao.Tela_Pai = Me

        _UC_Avancado = Slider_Menu.Retorna_UserControl(Of UC_Configuracoes_Email_Avancado)()
        _UC_Avancado.Tela_Pai = Me

        _UC_Firewall = Slider_Menu.Retorna_UserControl(Of UC_Configuracoes_Email_Firewall)()
        _UC_Firewall.Tela_Pai = Me

        _DChecker.Start()
        DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Looks the record up by CInt(Valor_Localizar) on a worker thread. If it is missing and
    ''' Procura_Codigo is 0, a message is shown and a blank row created on the UI thread. Focus and
    ''' re-enabling the side list are queued at Background priority. As an Async Sub it returns to
    ''' callers before the lookup finishes.
    ''' </summary>
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Await Task.Run(Sub()
                           If Not Controlador.Acha1_Ordem(CInt(Valor_Localizar)) Then
                               Dispatcher.BeginInvoke(Sub()
                                                          If Procura_Codigo = 0 Then
                                                              S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Media)
                                                              Controlador.Nova_Linha()
                                                          End If
                                                      End Sub)
                           End If
                       End Sub)

        Dispatcher.BeginInvoke(Sub()

                                   Setar_Foco(Valor_Localizar, False)

                                   Busca_Lateral.IsEnabled = True

                               End Sub, DispatcherPriority.Background)


    End Sub

    Public Async Sub Editar_Configuracao(ByVal Configuracao_Localizar As String)
        ' Looks the record up by its configuration text on a worker thread; whether it was found
        ' is not checked.
        Await Task.Run(Sub() Controlador.Acha1(Function(F As Configuracoes_Email) F.Configuracao = Configuracao_Localizar, Nothing, True))
    End Sub

    ''' <summary>
    ''' Loads a XAML resource dictionary from a relative pack URI and returns the entry under the
    ''' given key; a missing key yields Nothing.
    ''' </summary>
    Private Function Dicionario_Recursos(ByVal url As String, ByVal item As String) As Object
        Dim src As New Uri(url, UriKind.Relative)
        Dim rd As ResourceDictionary = Application.LoadComponent(src)
        Dim Saida As New Object
        Saida = rd.Item(item)
        Return Saida
    End Function

    ''' <summary>
    ''' Sets the screen up for use without a search screen: side list and delete hidden, window
    ''' buttons trimmed and the border style taken from Bordas_Shapes.xaml by the enum's name. With
    ''' Novo_Registro the new button becomes "Limpar" and a blank row is created; otherwise it is
    ''' hidden and save reads "Prosseguir".
    ''' </summary>
    Public Sub Exibir_Sem_Tela_Busca(ByVal Container As Grid, ByVal Container_Desabilitar As Grid, Optional ByVal Novo_Registro As Boolean = False,
                        Optional ByVal Mostrar_Fechar As Boolean = True, Optional ByVal Botao_Voltar As Boolean = False, Optional ByVal Gravar_Fecha As Boolean = False,
                        Optional ByVal Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Id_Personalizacao_Borda_Fundo_Configuracoes)

        Abriu_Sem_Tela_Busca = True
        Pode_Gravar_Layout = Novo_Registro

        DataContext = Controlador

        B_Novo.Content = "Limpar"
        B_Voltar.Content = "Voltar"
        Busca_Lateral.Visibility = Visibility.Collapsed

        _Gravar_Fecha = Gravar_Fecha
        Botoes_Controle_Tela.Mostrar_Chanfro = False
        Botoes_Controle_Tela.Mostra_Fechar = Mostrar_Fechar

        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Botoes_Controle_Tela.Mostra_Minimizar = False
        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        If Botao_Voltar Then B_Voltar.Visibility = Visibility.Visible

        Dim Objeto_Fundo_Borda As Object = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Ler_Nome(Borda_Fundo_Modulo))

        BordaExterna_Configuracoes.Style = Objeto_Fundo_Borda

        B_Apagar.Visibility = Visibility.Collapsed

        If Not Novo_Registro Then
            B_Novo.Visibility = Visibility.Collapsed
            B_Gravar.Content = "Prosseguir"
        End If

        B_Gravar.Margin = New Thickness(0, 0, 4, 0)

        Me.MinHeight = 500
        Me.MinWidth = 880
        Me.Padding = New Thickness(5)
        ' Configura here keeps this screen's own controller, since no search screen supplies one.
        Me.Configura()

        ' The screen is shown, and a new record opened, only when both containers are given.
        If Not Container Is Nothing And Not Container_Desabilitar Is Nothing Then
            Exibir_Tela(Me, Container, Container_Desabilitar, True, 200, 0, True, Nothing, Nothing, True, Nothing)
            If Novo_Registro Then Novo(, , )
        End If
    End Sub

    ''' <summary>
    ''' Returns False when there is no search screen outside embedded mode or when the user keeps
    ''' the unsaved changes.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If Tela_Busca Is Nothing AndAlso Not Abriu_Sem_Tela_Busca Then Return False

        ' With confirmation requested, refusing to discard leaves the current record untouched.
        If Verificar_DChecker AndAlso Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return False

        Limpa_Mensagens_Erro(Me)

        B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar(True)

        ' A Novo_Codigo of 0 replaces the row with a blank one; any other value keeps the row and
        ' only resets the screen.
        If Novo_Codigo = 0 Then
            ' Paused while the row and password boxes are reset, so the reset itself is not seen
            ' as an edit.
            _DChecker.Pausado = True

            Controlador.Nova_Linha()

            ' The password boxes are not bound, so a new row does not clear them by itself.
            _UC_Autenticacao.Senha_Autenticacao_Servidor.Password = ""
            _UC_Firewall.Senha_Autenticacao_Firewall.Password = ""

        End If

        ' Passing Nothing just brings the general tab forward.
        Slider_Menu.Seleciona_UserControl(Of UC_Configuracoes_Email_Geral)(Nothing, Nothing)

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        ' When the screen is not in any tree yet, the search screen is asked to show it.
        If Me.Parent Is Nothing AndAlso Tela_Busca IsNot Nothing Then Tela_Busca.Exibe_Tela_Edicao()

        _DChecker.Pausado = False

        ' The baseline is taken again only when a blank row was created.
        If Novo_Codigo = 0 Then _DChecker.Start()

        Return True
    End Function

    Public Sub Setar_Foco(Optional ByVal Valor_Localizar As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        ' Both parameters are ignored; focus simply moves to the next focusable element inside the
        ' screen.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Tipo_Log)
        ' Ordem and Nome come from the row at call time, which is why save and delete build their
        ' identifier text before calling here.
        Funcoes_Util_Dados.Gravar_Log(Modulo_Log.Configuracoes, Tela_Enum, Tipo, Nivel_Log.Baixo, Descricao, Controlador.Linha.Ordem, 0, Controlador.Linha.Nome, Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

End Class
