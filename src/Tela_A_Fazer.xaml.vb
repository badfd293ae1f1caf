' Code-behind for a WPF screen that edits one to-do record at a time, hosted by a search screen
' whose controller it shares. Configura must run before the screen loads, because it wires the
' controller as DataContext and creates the DirtyChecker that the Loaded handler starts. The
' checker decides when the save button is enabled. Novo prepares a blank row that can carry pinned
' values over, Editar loads a row asynchronously and reloads its permissions, and saving writes
' the row and then its permission lists. Printing runs a report search whose result comes back
' through the Pesquisa_Concluida event.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes

Public Class ControleEdicaoLocal
    Implements ITela_Edicao_Local

#Region " Daqui pra cima não mudar nada "

    ''' <summary>
    ''' Passed to the help-file lookup on F1 and to every log entry written by Grava_Log, so it ties
    ''' both to this screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_A_Fazer
        End Get
    End Property

#End Region

    ''' <summary>
    ''' WithEvents lets DirtyChanged drive B_Gravar. The instance is only created in Configura, so
    ''' every handler that touches it assumes Configura has already run.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Written through its backing field _Menu_Aberto by Mostra_Seguranca; True while the
    ''' permissions panel is shown or being shown.
    ''' </summary>
    Public ReadOnly Property Menu_Aberto As Boolean
    Public Property Tela_Busca As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.A_Fazer, S9_Classe_Dados.A_Fazer_Pesquisa_Detalhe, Classe_A_Fazer, ControleEdicaoLocal)

    Private _Controlador As Classe_A_Fazer
    ''' <summary>
    ''' Creates its own controller only if none exists yet. Configura overwrites the field with the
    ''' host's controller, so after that this property and _Controlador return the same object as
    ''' _Tela_Busca.Controlador.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_A_Fazer
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_A_Fazer
            End If
            Return _Controlador
        End Get
    End Property

    Private WithEvents Pesquisa_A_Fazer As New Classe_A_Fazer_Relatorio

    ''' <summary>
    ''' The Static local keeps a single panel for this instance. On first access it is built and put
    ''' into Grid_Permissoes, replacing whatever that grid held, and later reads return the same
    ''' panel.
    ''' </summary>
    Public ReadOnly Property UC_Permissoes As UC_Permissoes(Of S9_Classe_Dados.View_A_Fazer_Grupos, S9_Classe_Dados.View_A_Fazer_Funcionarios)
        Get
            Static Nova_Permissoes As UC_Permissoes(Of S9_Classe_Dados.View_A_Fazer_Grupos, S9_Classe_Dados.View_A_Fazer_Funcionarios) = Nothing
            If Nova_Permissoes Is Nothing Then
                Nova_Permissoes = New UC_Permissoes(Of S9_Classe_Dados.View_A_Fazer_Grupos, S9_Classe_Dados.View_A_Fazer_Funcionarios)(Nothing, Me.Tela_Raiz, Me.Tela_Em_Si)
                Grid_Permissoes.Children.Clear()
                Grid_Permissoes.Children.Add(Nova_Permissoes)
            End If
            Return Nova_Permissoes
        End Get
    End Property

    ''' <summary>
    ''' Wait indicator shown while the print report is prepared; it is hidden again on error or once
    ''' the results are handed off.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' These three fields hold values read from the old row in Novo. They must survive Nova_Linha,
    ''' which replaces Linha, before being written into the new row.
    ''' </summary>
    Private _Aux_Area As Integer
    Private _Aux_Terminar_Ate As DateTime?
    Private _Aux_Prioridade As Integer

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Stores the host and adopts its controller so the search screen and this editor work on the
    ''' same row. Only controls inside Grid_Conteudo are watched for changes.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai
        _Controlador = _Tela_Busca.Controlador
        Me.DataContext = _Controlador
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Conteudo
    End Sub

    ''' <summary>
    ''' WPF raises Loaded again each time the control is re-attached to the tree; the Static flag
    ''' limits focusing and starting the checker to the first time.
    ''' </summary>
    Private Sub Tela_A_Fazer_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True

        Titulo.Focus()
        _DChecker.Start()
    End Sub
    ''' <summary>
    ''' Starts the report search for the current row's Ordem. The wait screen is shown only when
    ''' starting the search does not throw, and the outcome arrives later in
    ''' Pesquisa_A_Fazer_Pesquisa_Concluida.
    ''' </summary>
    Private Sub B_Imprimir_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Imprimir.Click
        Dim Sender_Botao = sender
        Try
            Pesquisa_A_Fazer.Pesquisa_A_Fazer(_Controlador.Linha.Ordem, False)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Sender_Botao)
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True)
            Exit Sub
        End Try
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Me.Tela_Raiz, Me.Tela_Em_Si)
    End Sub

#Region " Tela Controle "

    ''' <summary>
    ''' Closing is cancelled when the user declines to discard unsaved changes.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
    End Sub

#End Region

#Region " Ao clicar nos botões de adicionar (+) e (-) do Campo Multivalorado """

    ''' <summary>
    ''' Opens the basic registration dialog for areas, with Titulo passed as the control to refocus.
    ''' </summary>
    Private Sub Area_Novo_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Area_Novo.Click
        _DChecker.Forcar_Carregar()
        _Controlador.Detalhe_Areas.Cadastro_Basico(Me.Tela_Raiz, Me.Tela_Em_Si, New S9_Utilitarios_Dados.UC_Cadastro_Basico_Inativo, "A Fazer - Áreas", Titulo)
    End Sub

#End Region

#Region " Ao clicar no botão """

    ''' <summary>
    ''' Opens the area lookup pre-filtered with the text already typed and placed with 200/70
    ''' margins; Area_Busca is passed as the control that receives the choice or the focus back.
    ''' </summary>
    Private Sub Area_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Area_Busca.Clicou_Lupa
        Controlador.Detalhe_Areas.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Áreas - Busca", Titulo, Nothing, Area_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Area_Busca)
    End Sub

#End Region

#Region " Botões de Controle da Tela (Fixos) """

#Region " Voltar "

    ''' <summary>
    ''' Order matters here. The user confirms discarding changes, the permissions panel is hidden
    ''' only if it is open, the checker restarts, and only then does the host remove this screen.
    ''' </summary>
    Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub
        Mostra_Seguranca(True)
        _DChecker.Start()
        _Tela_Busca.Remove_Tela()
    End Sub

#End Region

#End Region

#Region "KeyDown da Tela"

    ''' <summary>
    ''' Every key is marked handled up front and only Case Else releases it. A recognised shortcut
    ''' whose button is disabled is therefore still swallowed, even though it does nothing.
    ''' </summary>
    Private Sub Tela_A_Fazer_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                If Not B_Gravar.IsEnabled Then Exit Sub
                ' Moving focus to the save button first lets bindings that update on lost focus
                ' push the value being typed before Gravar runs.
                B_Gravar.Focus()
                B_Gravar.Gravar()
            Case Key.F5
                If Not B_Novo.IsEnabled Then Exit Sub
                B_Novo_Click()
            Case Key.Escape
                If Not Botoes_Controle_Tela.IsEnabled Then Exit Sub
                Botoes_Controle_Tela.Fechar()
            Case Key.F11
                If Not B_Voltar.IsEnabled Then Exit Sub
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Eventos do DirtyChecker"

    ''' <summary>
    ''' Save is enabled exactly while the checker reports unsaved changes.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Eventos da Pesquisa_A_Fazer"

    ''' <summary>
    ''' On error the message is shown, focus moves to the next control once the dialog closes, and
    ''' the wait screen is hidden. On success the wait screen's callback opens the report before it
    ''' is hidden.
    ''' </summary>
    Private Sub Pesquisa_A_Fazer_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Pesquisa_A_Fazer.Pesquisa_Concluida
        e.Handled = True
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, AddressOf FocusNext)
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
            Exit Sub
        End If

        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Me.Tela_Raiz, Me.Tela_Em_Si, CallBack:=AddressOf ShowSearchResults)
        Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
    End Sub

    Private Sub FocusNext()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' The report opening is queued on the dispatcher, so it runs after the current animation call
    ''' returns. Retorno_Foco sends focus back to the print button when the report closes.
    ''' </summary>
    Private Sub ShowSearchResults()
        Me.Dispatcher.BeginInvoke(Sub()
                                      Relatorio.Retorno_Foco = B_Imprimir
                                      Dim Hora_Hoje = Pesquisa_A_Fazer.MSSQL_GetDate()
                                      Controlador.Abrir_Relatorio_A_Fazer(Pesquisa_A_Fazer.Lista)
                                  End Sub)

    End Sub

#End Region

#Region " Novo Registro "

    ''' <summary>
    ''' Hides the permissions panel if it is open, then starts a new record, asking first about
    ''' unsaved changes.
    ''' </summary>
    Public Sub B_Novo_Click() Handles B_Novo.Click
        Mostra_Seguranca(True)
        Novo(True)
    End Sub

    ''' <summary>
    ''' Returns False when there is no host or the user keeps the pending edits. A screen that is
    ''' not in the visual tree asks the host to show it first. Pinned fields carry the current value
    ''' into the new row, and unpinned ones reset to area 0, priority 30 and no deadline. For
    ''' example, with Prioridade pinned and the current row at 10, the new row gets 10; unpinned, it
    ''' gets 30.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If _Tela_Busca Is Nothing Then Return False
        If Me.Parent Is Nothing Then
            _Tela_Busca.Exibe_Tela_Edicao()
        End If

        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then
                Return False
            End If
        End If

        Funcoes.Limpa_Mensagens_Erro(Me)

        B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar()
        If Label_Area.Pinado Then
            _Aux_Area = _Controlador.Detalhe_Areas.Valor_Salvar
        Else
            _Aux_Area = 0
        End If
        If Label_Prioridade.Pinado Then
            'Mantém o último valor gravado para a funcionalidade do "Repetir ultimo registro"
            _Aux_Prioridade = _Controlador.Linha.Prioridade
        Else
            _Aux_Prioridade = 30
        End If
        If Label_Terminar_Ate.Pinado Then
            'Mantém o último valor gravado para a funcionalidade do "Repetir ultimo registro"
            _Aux_Terminar_Ate = _Controlador.Linha.Terminar_Ate
        Else
            _Aux_Terminar_Ate = Nothing
        End If

        ' The checker is paused while the row is swapped and the carried values are written back,
        ' then restarted, so these assignments do not count as user edits.
        _DChecker.Pausado = True
        _Tela_Busca.Controlador.Nova_Linha()

        _Controlador.Detalhe_Areas.Valor_Salvar = _Aux_Area

        _Controlador.Linha.Prioridade = _Aux_Prioridade
        _Controlador.Linha.Terminar_Ate = _Aux_Terminar_Ate

        ' Permissions start empty for an unsaved row (Ordem_Pai 0), with only the current user
        ' added.
        Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = 0
        Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Limpa_Listas_Seguranca()
        Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Adiciona_Funcionario(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, True)


        _DChecker.Start()

        Setar_Foco(0)
        Return True
    End Function

#End Region

#Region "Editar Registros"

    ''' <summary>
    ''' Async Sub, so callers such as the side list continue before loading ends. The checker's
    ''' earlier active state is captured after loading, and it is restarted only if it was active,
    ''' both on failure and on success. On success the side list is reloaded around this row's Ordem
    ''' and that row's permissions are loaded.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Dim Recuperou_Controle As Boolean = _Controlador.Linha IsNot Nothing
        Dim DChecker_Ativo As Boolean

        ' The load is awaited in both cases so that Linha.Ordem below refers to the loaded row.
        If Recuperou_Controle Then
            Recuperou_Controle = Await _Controlador.Carregar(Valor_Localizar, Procura_Codigo, UserState:=_Controlador.Ultimo_Alterador_De_Codigos)
            DChecker_Ativo = _DChecker.Ativo
            _DChecker.Forcar_Carregar()
        Else
            Recuperou_Controle = Await _Controlador.Carregar(Valor_Localizar, Procura_Codigo, UserState:=_Controlador.Ultimo_Alterador_De_Codigos)
            DChecker_Ativo = _DChecker.Ativo
            _DChecker.Forcar_Carregar()
        End If

        If Not Recuperou_Controle Then
            ShowRecordNotFound()
            If DChecker_Ativo Then _DChecker.Start()
            Exit Sub
        End If

        Busca_Lateral.Recarrega_Pesquisa(_Controlador.Linha.Ordem)

        Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Forcar_Carregamento(_Controlador.Linha.Ordem)

        Setar_Foco()
        If DChecker_Ativo Then _DChecker.Start()
    End Sub

    ''' <summary>
    ''' Leaves a blank row in place before warning, and the dialog returns focus to B_Novo.
    ''' </summary>
    Private Sub ShowRecordNotFound()
        _Tela_Busca.Controlador.Nova_Linha()
        Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
    End Sub

#End Region

#Region "Apagar Linha da Classe"

    ''' <summary>
    ''' Aborts without a prompt when the user lacks delete permission. Otherwise it asks for
    ''' confirmation with "Não" focused by default, and the answer is handled in OnDeleteConfirmed.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, "A_Fazer", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Apagar_Registro, B_Apagar) Then Exit Sub
        Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Dialogo_Padrao_Em_Foco:="Não")
        AddHandler Dlg.Dialogo_Concluido, AddressOf OnDeleteConfirmed
    End Sub
    ''' <summary>
    ''' Only the exact text "Não" cancels; any other selected button proceeds with the delete.
    ''' </summary>
    Private Sub OnDeleteConfirmed(d As S9_Funcoes.Dialogo, args As S9_Funcoes.Dialogo_Concluido_EventArgs)
        If d.Botao_Selecionado = "Não" Then
            B_Apagar.Focus()
            Exit Sub
        End If

        Try
            ' The log text is captured before Apagar_Linha, while the row's Ordem and Titulo are
            ' still those of the deleted record.
            Dim Num_Item_Apagado = _Controlador.Linha.Ordem & " - " & _Controlador.Linha.Titulo
            _Controlador.Apagar_Linha()
            Grava_Log("Apagou registro: " & Num_Item_Apagado, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Apagar)
            ' The checker is restarted before B_Novo_Click, so the Novo(True) call it makes finds
            ' no pending changes and moves to a blank row without prompting.
            _DChecker.Start()
            B_Novo_Click()
        Catch ex2 As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
            JaltaRioControls.JaltaRioMessageBox.Show(ex2.Message)
        Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar)
        End Try

    End Sub

#End Region

#Region " Gravar """

    ''' <summary>
    ''' The permission checked depends on the row: Ordem 0 means an unsaved row and needs insert
    ''' rights, while any other Ordem, say 57, needs alter rights. Setting Ocorreu_Erro tells the
    ''' save button that the save failed.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, "A_Fazer", If(_Controlador.Linha.Ordem = 0, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Inserir_Registro, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar_Registro), B_Gravar) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Dim Controle_Dialogo_Erro As Control = B_Gravar
        Try
            _Tela_Busca.Controlador.Gravar_Linha()
            _DChecker.Start()
            ' Permission lists are written only when at least one group or employee entry exists.
            ' Ordem_Pai takes the row's Ordem as read after Gravar_Linha.
            If Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios.Count > 0 Or Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Seguranca_Grupos.Count > 0 Then
                Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = _Controlador.Linha.Ordem
                Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Atualiza_Grupos()
                Me.UC_Permissoes.Controlador_Escritorio_Seguranca.Atualizar_Funcionarios()
            End If
            B_Novo.Focus()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            B_Gravar.IsEnabled = True
            Select Case ex.Nome_Campo
                Case "Título"
                    Controle_Dialogo_Erro = Titulo
                    Titulo.Mensagem_Erro = ex.Message
                Case "Área"
                    Controle_Dialogo_Erro = Area_Busca
                    Area_Busca.Mensagem_Erro = ex.Message
                Case "Terminar até"
                    Controle_Dialogo_Erro = Data_Terminar
                    Data_Terminar.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Dialogo_Erro,)
        Catch Ex3 As Exception
            e.Ocorreu_Erro = True
            B_Gravar.IsEnabled = True
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ex3.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Dialogo_Erro,)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Both parameters are ignored; focus always goes to Titulo.
    ''' </summary>
    Public Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        Titulo.Focus()
    End Sub

#Region "Menus da Tela"

    ''' <summary>
    ''' Each menu entry runs one count on the controller and shows it in a dialog that returns focus
    ''' to Titulo. Menu names not listed do nothing. Qtde_Registros is declared without a type, so
    ''' it is an Object.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim Menu_Retorno = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)
        Select Case Menu_Retorno
            Case "MENU_CONFIGURAR_CONTAGEM_REGISTROS"
                Dim Qtde_Registros
                Qtde_Registros = Controlador.Contar_Registros()
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Registros Gravados", "Quantidade de registros gravados por mim: " & Qtde_Registros, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Retorno_Foco:=Me.Titulo)
            Case "MENU_CONFIGURAR_CONTAGEM_TOTAL_CONCLUIDOS"
                Dim Qtde_Registros
                Qtde_Registros = Controlador.Contar_Total_Concluidos()
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Registros Gravados", "Total de registros gravados por mim e concluídos: " & Qtde_Registros, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Retorno_Foco:=Me.Titulo)
            Case "MENU_CONFIGURAR_CONTAGEM_TOTAL_NAO_CONCLUIDOS"
                Dim Qtde_Registros
                Qtde_Registros = Controlador.Contar_Total_Nao_Concluidos()
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Registros Gravados", "Total de registros gravados por mim e não concluídos: " & Qtde_Registros, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Retorno_Foco:=Me.Titulo)
            Case "MENU_CONFIGURAR_CONTAGEM_REGISTROS_VENCEM_HOJE"
                Dim Qtde_Registros
                Qtde_Registros = Controlador.Contar_Registros_Vencem_Hoje()
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Registros Gravados", "Total de registros gravados por mim que vencem hoje: " & Qtde_Registros, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Retorno_Foco:=Me.Titulo)
        End Select
    End Sub

    Private Sub Botao_Seguranca_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Botao_Seguranca.Click
        Mostra_Seguranca()
    End Sub

    ''' <summary>
    ''' Toggles the permissions panel. With Somente_Esconder True, a closed panel stays closed and
    ''' an open one is hidden. The initial New Storyboard is always replaced by a resource.
    ''' </summary>
    Private Sub Mostra_Seguranca(Optional Somente_Esconder As Boolean = False)
        If Not _Menu_Aberto And Somente_Esconder Then Exit Sub

        Dim animacoes As Storyboard = New Storyboard()
        If Not _Menu_Aberto Then
            animacoes = CType(FindResource("Mostra_Permissoes"), Storyboard)
            _Menu_Aberto = True

            ' FindResource returns the same shared Storyboard on every call, so the handler is
            ' removed before being added to keep it from firing more than once per run.
            RemoveHandler animacoes.Completed, AddressOf OnShowPermissionsCompleted
            AddHandler animacoes.Completed, AddressOf OnShowPermissionsCompleted
            Botao_Seguranca.Tag = False

        Else
            animacoes = CType(FindResource("Esconde_Permissoes"), Storyboard)
            _Menu_Aberto = False

            RemoveHandler animacoes.Completed, AddressOf OnHidePermissionsCompleted
            AddHandler animacoes.Completed, AddressOf OnHidePermissionsCompleted
            Botao_Seguranca.Tag = True
        End If

        'Força para o controle atualizar o seu Enabled de acordo com o Binding,
        'de forma imediana
        Grid_Permissoes.GetBindingExpression(Grid.IsEnabledProperty).UpdateTarget()

        animacoes.Begin()
    End Sub
    ''' <summary>
    ''' Once the panel is fully shown, focus moves into it.
    ''' </summary>
    Private Sub OnShowPermissionsCompleted(sender As Object, e As EventArgs)
        Me.UC_Permissoes.B_Adicionar_Usuario.Focus()
    End Sub

    ''' <summary>
    ''' Once the panel is hidden, focus returns to the area field.
    ''' </summary>
    Private Sub OnHidePermissionsCompleted(sender As Object, e As EventArgs)
        Area_Busca.Focus()
    End Sub

#End Region

#Region " Cliques no Menu Lateral "

    ''' <summary>
    ''' Cancels the move when the list is disabled or the user keeps unsaved edits. When the move is
    ''' allowed, the checker is paused before the selection changes and Editar loads the new row.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Busca_Lateral.IsEnabled Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
        If Not e.Cancelar_Mover Then
            _DChecker.Pausado = True
        End If
    End Sub

    ''' <summary>
    ''' A cleared selection (-1) is ignored. Reselecting the row already loaded does not reload it.
    ''' Otherwise the row is loaded by Ordem without returning to the first tab.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub
        If Controlador.Linha.Ordem = DirectCast(Busca_Lateral.SelectedItem, S9_Classe_Dados.A_Fazer_Pesquisa_Detalhe).Ordem Then Exit Sub
        Editar(DirectCast(Busca_Lateral.SelectedItem, S9_Classe_Dados.A_Fazer_Pesquisa_Detalhe).Ordem, False, 0, True)
    End Sub

#End Region

#Region " Log """

    ''' <summary>
    ''' The entry is tied to the Ordem of Controlador.Linha at the time of the call and to the
    ''' current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Escritorio, Me.Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Geral, Descricao, Controlador.Linha.Ordem, 0, "", S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

#End Region
End Class
