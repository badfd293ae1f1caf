' Drives the price-remarking edit screen around one Classe_Remarcacao_Preco controller that is
' bound as DataContext, and hosts the general and filter user controls taken from Slider_Menu.
' When Habilita_Corporate is on and a Tela_Busca_Simples has called Configura, the screen shares
' that search's controller and hands maximize, minimize, dock and close requests to it. Otherwise
' it works alone with its own controller. DChecker watches Grid_Host, keeps B_Gravar enabled while
' edits exist, and is restarted after each load, new row, save or delete. Paths that replace or
' leave the current row first ask DChecker to confirm discarding unsaved changes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Seguranca
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados.Arquivos_Ajuda
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports System.ComponentModel
Imports S9_Utilitarios_Dados

Public Class Tela_Remarcacao_Preco
    Inherits JaltaRioTela_Acoplavel
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Identifies this screen to the F1 help and to every record written by Grava_Log.
    ''' </summary>
    Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.REMARCACAO_PRECO

    ''' <summary>
    ''' Set only by Configura and Nothing otherwise, so the Corporate branches below test it before
    ''' handing window actions to the search.
    ''' </summary>
    Private _Tela_Busca As S9_Telas.Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Remarcacao_Precos, Remarcacao_Precos, S9_Classes.Classe_Remarcacao_Preco, Tela_Remarcacao_Preco)
    Private _UC_Remarca_Preco_Geral As UC_Remarcacao_Preco_Geral
    Private _UC_Remarca_Preco_Filtros As UC_Remarcacao_Preco_Filtros
    Private _UC_Remarca_Preco_Nova_Configuracao As UC_Remarcacao_Preco_Geral_Nova_Configuracao
    Private _UC_Remarca_Preco_Lista_Produtos As UC_Remarcacao_Preco_Lista_Produtos

    ''' <summary>
    ''' Replaced in Configura, which then rebinds DataContext and Busca_Lateral to the new instance.
    ''' </summary>
    Private WithEvents _Controlador As S9_Classes.Classe_Remarcacao_Preco

    Public WithEvents DChecker As New DirtyChecker
    ''' <summary>
    ''' Captured when the instance is created and checked each time the configuration menu is
    ''' chosen.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.REMARCACAO_PRECO
    Private _Editando As Boolean = False
    Private _Espera_Remarcacao As Espera_Circular
    Public ReadOnly Property Editando As Boolean
        Get
            Return _Editando
        End Get
    End Property
    Public ReadOnly Property Controlador As S9_Classes.Classe_Remarcacao_Preco
        Get
            Return _Controlador
        End Get
    End Property
    ''' <summary>
    ''' With Habilita_Corporate_Plus the owner is the search screen, which is Nothing until
    ''' Configura runs; otherwise the screen is its own owner.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Object
        Get
            If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate_Plus Then
                Return _Tela_Busca
            Else
                Return Me
            End If
        End Get
    End Property
    Public ReadOnly Property UC_Remarcacao_Preco_Geral() As UC_Remarcacao_Preco_Geral
        Get
            Return _UC_Remarca_Preco_Geral
        End Get
    End Property
    Public ReadOnly Property UC_Remarca_Preco_Filtros() As UC_Remarcacao_Preco_Filtros
        Get
            Return _UC_Remarca_Preco_Filtros
        End Get
    End Property
    Public Sub New()
        InitializeComponent()

        ' Slider_Menu creates the general and filter controls; the references kept here let
        ' Setar_Foco, Habilita_Botoes_Grid and the save error handling reach their fields, and
        ' Tela_Pai gives each control a way back to this screen.
        _UC_Remarca_Preco_Geral = Slider_Menu.Retorna_UserControl(Of UC_Remarcacao_Preco_Geral)()
        _UC_Remarca_Preco_Geral.Tela_Pai = Me

        _UC_Remarca_Preco_Filtros = Slider_Menu.Retorna_UserControl(Of UC_Remarcacao_Preco_Filtros)()
        _UC_Remarca_Preco_Filtros.Tela_Pai = Me

        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = True Then
            ' In Corporate mode the screen stops being its own focus scope, so logical focus is
            ' tracked by the enclosing scope.
            FocusManager.SetIsFocusScope(Me, False)
        End If
        ' Opened from the menu no search screen configures it: it works with its own controller.
        _Controlador = New S9_Classes.Classe_Remarcacao_Preco
        Me.DataContext = Controlador

    End Sub
    Private Sub B_Remarcar_Click() Handles B_Remarcar.Click
        Remarcar_Precos()
    End Sub
    Private Sub Menu_Opcoes_Remarcacao_Click(sender As Object, e As RoutedEventArgs)
        Dim Nome_Menu As String = S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        ' Only MENU_CONFIGURAR_TELA is acted on; any other menu name falls through with no effect.
        Select Case Nome_Menu

            Case "MENU_CONFIGURAR_TELA"
                If Not (_Permite_Abrir_Configuracao) Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If
                Dim UC_Remarcacao_Preco_Configuracoes_Local As New Tela_Remarcacao_Preco_Configuracoes(Me)
                ' The configuration screen receives this instance, and once shown, focus goes to
                ' Branco in Corporate mode or to its back button otherwise.
                Exibir_Tela(UC_Remarcacao_Preco_Configuracoes_Local, Tela_Raiz, Tela_Em_Si, True, 200, 0, True,
                            Sub()
                                If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
                                    UC_Remarcacao_Preco_Configuracoes_Local.Branco.Focus()
                                Else
                                    UC_Remarcacao_Preco_Configuracoes_Local.B_Voltar_Configuracao.Focus()
                                End If
                            End Sub, Nothing, True, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' With a search attached in Corporate mode, the local action is cancelled and the search
    ''' performs it on the window it owns; without a search the default action proceeds. The
    ''' minimize and dock handlers below follow the same rule.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Maximizar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Maximizar, Botoes_Controle_Tela.Antes_Restaurar
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate AndAlso _Tela_Busca IsNot Nothing Then
            e.Cancelar = True
            _Tela_Busca.Maximizar_Restaurar()
        End If
    End Sub
    Private Sub Botoes_Controle_Tela_Minimizar_Click(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Minimizar
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate AndAlso _Tela_Busca IsNot Nothing Then
            e.Cancelar = True
            _Tela_Busca.Minimizar()
        End If
    End Sub
    Private Sub Botoes_Controle_Tela_Desacoplar_Acoplar_Click(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar, Botoes_Controle_Tela.Antes_Desacoplar
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate AndAlso _Tela_Busca IsNot Nothing Then
            e.Cancelar = True
            _Tela_Busca.Acoplar_Desacoplar()
        End If
    End Sub
    Private Sub Botoes_Controle_Tela_Fechar_Click(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' A per-instance Static: once it is set, every later Antes_Fechar on this instance returns
        ' at once, so the unsaved-changes question is asked at most once after a confirmed close.
        Static valor_vindo_da_busca As Boolean = False
        If valor_vindo_da_busca = True Then
            Exit Sub
        End If
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate AndAlso _Tela_Busca IsNot Nothing Then
            ' True when the user chooses to keep the changes; the close is then cancelled and the
            ' flag stays False, so a later close asks again.
            Dim Cancelar_Tela = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
            If Cancelar_Tela = True Then
                e.Cancelar = True
                Exit Sub
            End If
            valor_vindo_da_busca = True
            e.Cancelar = True
            _Tela_Busca.Fechar(False)
        End If
    End Sub
    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' Also reached from F5 and after a delete; a refused confirmation leaves the current row
        ' untouched.
        If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        Novo(True)
    End Sub
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Mensagem As String
        Dim Controle As Control = B_Gravar
        Dim Log_Gravacao As String
        Try
            Dim Gravacao_Insercao As Boolean
            ' A row whose Ordem is 0 has not been stored yet, so Inserir is checked, and any other
            ' Ordem checks Alterar; it is read before Gravar_Linha so the choice reflects the row
            ' as it was before saving.
            Gravacao_Insercao = _Controlador.Linha.Ordem = 0
            If Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, NameOf(Remarcacao_Precos), If(Gravacao_Insercao, Classe_Segurancas.Tipo_Funcao.Inserir, Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) = False Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If
            _Controlador.Gravar_Linha()
            ' After a successful save, the view returns to the general tab and DChecker takes the
            ' saved state as clean, which disables B_Gravar. In Corporate mode PART_Adicionar is
            ' re-evaluated against the row's Ordem.
            Slider_Menu.Seleciona_UserControl(Of UC_Remarcacao_Preco_Geral)(Nothing, Nothing)
            DChecker.Start()
            Habilita_Botoes_Grid()
            B_Novo.Focus()
            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                Dim Tipo_Log As String = IIf(Gravacao_Insercao = True, "Gravou um novo registro", "Alterou um registro")
                Grava_Log(Tipo_Log & " - " & "Ordem " & Controlador.Linha.Ordem, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Registro)
            End If
            ' Both branches write the same audit action; only the text differs between insert and
            ' change.
            If Gravacao_Insercao = True Then
                Log_Gravacao = "Gravou a configuração" & " " & _UC_Remarca_Preco_Geral.Nome_Configuracao.Text & " - " & "Ordem" & " " & Controlador.Linha.Ordem
                Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.S9_Telas, S9_Classe_Dados.Util.Log.[Enum].Telas.PRECOS_REMARCACAO, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.INSERIU_CONFIGURACAO_REMARCACAO_PRECOS, Log_Gravacao)
            Else
                Log_Gravacao = "Alterou a configuração" & " " & _UC_Remarca_Preco_Geral.Nome_Configuracao.Text & " - " & "Ordem" & " " & Controlador.Linha.Ordem
                Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.S9_Telas, S9_Classe_Dados.Util.Log.[Enum].Telas.PRECOS_REMARCACAO, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.INSERIU_CONFIGURACAO_REMARCACAO_PRECOS, Log_Gravacao)
            End If
            ' Skips the dialog at the end, which is reached only after a catch block has filled
            ' Mensagem.
            Exit Sub
        Catch excecao As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Mensagem = excecao.Message
            Select Case excecao.Nome_Campo
                Case NameOf(_Controlador.Linha.Nome)
                    Controle = _UC_Remarca_Preco_Geral.Nome_Configuracao
                    _UC_Remarca_Preco_Geral.Nome_Configuracao.Mensagem_Erro = Mensagem
            End Select
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Mensagem = ex.Message
        End Try
        ' When the dialog completes, it selects the general tab and focuses Controle.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() Slider_Menu.Seleciona_UserControl(Of UC_Remarcacao_Preco_Geral)(Nothing, Controle), "", TextAlignment.Center, False, True, False)
    End Sub
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' With a search attached in Corporate mode, this screen is removed from the search after
        ' confirmation; otherwise it calls Fechar(False) with no DChecker prompt here.
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = True AndAlso _Tela_Busca IsNot Nothing Then
            If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                Exit Sub
            Else
                _Tela_Busca.Remove_Tela()
            End If
        Else
            Me.Fechar(False)
        End If
    End Sub
    Private Sub Tela_Remarcacao_Preco_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set first and reset only in Case Else, so every listed key is consumed even
        ' when its condition blocks the action.
        e.Handled = True
        Select Case e.Key
            Case Key.F1 ' AJUDA
                Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 saves only in Corporate mode and only while B_Gravar is enabled, that is,
                ' while DChecker reports edits.
                If B_Gravar.IsEnabled = True And S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate() = True Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled = True Then
                    B_Novo_Click()
                End If
            Case Key.Escape
                'ESCAPE
                If Botoes_Controle_Tela.IsEnabled = True Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Key.F11
                If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
                    If B_Voltar.IsEnabled = True Then
                        B_Voltar_Click()
                    End If
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        ' The Excluir permission is checked before the user is asked, and the dialog's default
        ' answer is "Não".
        If Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, NameOf(S9_Classe_Dados.Remarcacao_Precos), Classe_Segurancas.Tipo_Funcao.Excluir, B_Apagar, "", True) = False Then
            Exit Sub
        End If

        Dim _Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
        AddHandler _Dialogo.Dialogo_Concluido,
            Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                ' Any answer other than "Não" proceeds to delete.
                If d.Botao_Selecionado = "Não" Then
                    B_Apagar.Focus()
                    Exit Sub
                End If

                Try
                    ' Nome and Ordem are copied before Apagar_Linha, so the audit lines describe
                    ' the row that was removed.
                    Dim Nome_Local As String = Controlador.Linha.Nome
                    Dim Descricao_Log_Auditoria As String = "Ordem:" & Controlador.Linha.Ordem & " Nome:" & Controlador.Linha.Nome

                    Controlador.Apagar_Linha()

                    Grava_Log("Apagou registro: " & Nome_Local, Tipo_Log.Exclusao)
                    Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.S9_Telas, S9_Classe_Dados.Util.Log.[Enum].Telas.PRECOS_REMARCACAO, S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.Apagou, Descricao_Log_Auditoria)
                    ' Restarting DChecker first clears the dirty state, so the check in
                    ' B_Novo_Click passes silently and a blank row is loaded.
                    _DChecker.Start()
                    B_Novo_Click()
                Catch ex_falha_insercao As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_falha_insercao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
                Catch ex_falha_exclusao As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_falha_exclusao.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                Catch ex As Exception
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                End Try
            End Sub
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged
        ' B_Gravar is enabled exactly while DChecker reports the bound values differ from those at
        ' its last Start.
        B_Gravar.IsEnabled = e.Dirty
    End Sub
    ''' <summary>
    ''' The search calls this before Editar or Novo. In search mode it must come first, since Novo
    ''' uses _Tela_Busca whenever the screen has no Parent.
    ''' </summary>
    Public Shadows Sub Configura(Tela_Pai As S9_Telas.Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
            ' In Corporate mode this screen and the search work on one controller instance.
            _Controlador = _Tela_Busca.Controlador
        Else
            _Controlador = New S9_Classes.Classe_Remarcacao_Preco
        End If
        DChecker.Container = Grid_Host
        Me.DataContext = _Controlador
        Busca_Lateral.DataContext = _Controlador
    End Sub
    ''' <summary>
    ''' As an Async Sub it returns to its caller at the first Await, so callers such as
    ''' Busca_Lateral_SelectionChanged go on before the row is read.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Dim Valor_Local_Localizar As Object = Valor_Localizar
        Dim Familia As Object = Procura_Codigo
        ' The row is read into the controller the screen shows (the search's own one in Corporate mode).
        Dim Controlador_Busca As S9_Classes.Classe_Remarcacao_Preco = _Controlador
        Await Task.Factory.StartNew(
                Sub()
                    If Not Controlador_Busca.Acha1(Valor_Local_Localizar) Then '' Nao achou a linha apresenta mensagem e cria nova
                        Dispatcher.BeginInvoke(
                            Sub()
                                ' Familia is an Object compared with 0; a non-zero Procura_Codigo
                                ' leaves the controller as Acha1 left it and shows no message.
                                If Familia = 0 Then
                                    Controlador_Busca.Nova_Linha()
                                    Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                                End If
                            End Sub)
                    End If
                End Sub)
        ' Opened from the search, the screen is shown once its row is read; that row is the unchanged state.
        If Parent Is Nothing AndAlso _Tela_Busca IsNot Nothing Then _Tela_Busca.Exibe_Tela_Edicao()
        DChecker.Start()
        ' In Corporate mode PART_Adicionar follows the loaded row's Ordem.
        Habilita_Botoes_Grid()
    End Sub
    Public Overloads Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        ' Exit Function returns the default False, so Corporate Plus with no search attached does
        ' nothing.
        If _Tela_Busca Is Nothing AndAlso _Controlador.Habilita_Funcoes_Corporate_Plus Then
            Exit Function
        End If

        ' Without a Parent the screen is not shown yet, so the search displays it first; this path
        ' relies on _Tela_Busca being set.
        If Me.Parent Is Nothing Then
            _Tela_Busca.Exibe_Tela_Edicao()
        End If

        ' In Corporate mode with Verificar_DChecker, a user who keeps the changes makes Novo
        ' return False with the row unchanged.
        If Verificar_DChecker = True And S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = True Then
            If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return False
        End If

        ' Pausing DChecker keeps the reset of the row from counting as an edit, and Start below
        ' takes the blank row as the baseline; a non-zero Novo_Codigo keeps both the current row
        ' and the baseline.
        If Novo_Codigo = 0 Then '' Controle para nao gerar uma nova caso o codigo ja exista
            DChecker.Pausado = True
            _Controlador.Nova_Linha()
        End If
        Funcoes.Limpa_Mensagens_Erro(Me)
        B_Gravar.Ocultar_Gravado()
        If Novo_Codigo = 0 Then
            DChecker.Start()
        End If
        Setar_Foco()
        Me.Habilita_Botoes_Grid()
        Return True
    End Function
    ''' <summary>
    ''' Focus depends only on the selected tab. Tab 0 tries Nome_Configuracao, then PART_Adicionar,
    ''' then the next focusable element; any other tab moves to the next element in the filters
    ''' control.
    ''' </summary>
    Public Overloads Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        If Slider_Menu.SelectedIndex = 0 Then '' Configuracao geral
            If _UC_Remarca_Preco_Geral.Nome_Configuracao.IsEnabled = True Then
                _UC_Remarca_Preco_Geral.Nome_Configuracao.Focus()
            ElseIf _UC_Remarca_Preco_Geral.PART_Adicionar.IsEnabled = True Then
                _UC_Remarca_Preco_Geral.PART_Adicionar.Focus()
            Else
                _UC_Remarca_Preco_Geral.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            End If
        Else '' Aba de filtros
            _UC_Remarca_Preco_Filtros.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub
    Private Sub Tela_Remarcacao_Preco_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Runs on every Loaded outside Corporate mode, while the steps after the Static guard run
        ' only on this instance's first Loaded, since WPF raises Loaded again when an element is
        ' re-attached.
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = False Then
            Habilita_Botoes_Grid()
        End If

        Static Primeira_Execucao As Boolean = False
        If Primeira_Execucao = True Then Exit Sub
        Primeira_Execucao = True

        Setar_Foco()
        ' Set here as well as in Configura, so a screen opened without a search still has a
        ' container to watch.
        DChecker.Container = Grid_Host
        DChecker.Start()
    End Sub

    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        ' Moving the side search away is cancelled when the user keeps unsaved changes.
        e.Cancelar_Mover = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' Index -1 means the selection was cleared, so there is nothing to load.
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If
        ' Picking the row already loaded does nothing; otherwise Editar loads by the item's Ordem
        ' with Usar_Ordem True and stays on the current tab.
        If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, View_Remarcacao_Precos).Ordem Then Exit Sub
        Editar(CType(Busca_Lateral.SelectedItem, View_Remarcacao_Precos).Ordem, False, 0, True)

        Funcoes.Limpa_Mensagens_Erro(Me)
        ' An empty RemovedItems means nothing was selected before, so focus is set only on the
        ' first pick.
        If e.RemovedItems.Count = 0 Then
            Setar_Foco(CType(Busca_Lateral.SelectedItem, View_Remarcacao_Precos).Ordem)
        End If
    End Sub

    Private Sub B_Fechar_PostIt_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar_PostIt.Click
        Visibilidade.SetVisibilidade_Atual(PostIt_Remarcacao, Visibility.Collapsed)
    End Sub
    Private Sub Remarcar_Precos()
        ' With Confirmar_Remarcacao the user reviews products in the list screen before remarking;
        ' otherwise the controller remarks at once.
        If Controlador.Confirmar_Remarcacao Then
            _UC_Remarca_Preco_Lista_Produtos = New UC_Remarcacao_Preco_Lista_Produtos(Me)
            Exibir_Tela(_UC_Remarca_Preco_Lista_Produtos, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Sub() _UC_Remarca_Preco_Lista_Produtos.B_Remarca_Proximo.Focus(), Nothing, True, Nothing)
        Else
            Remarcar_Precos_Direto()
        End If
    End Sub
    Private Sub Controlador_Lista_Produtos_Prod_Serv_Remarcacao(Prod_Serv As View_Prod_Serv_Remarcacao_Precos)
        If Not _Espera_Remarcacao Is Nothing Then
            ' The text goes through Dispatcher.Invoke so this can be called off the UI thread;
            ' code 15 and name "Arroz" show "15 - Arroz". Nothing happens while _Espera_Remarcacao
            ' is Nothing.
            Me.Dispatcher.Invoke(Sub() Me._Espera_Remarcacao.Mensagem_Auxilixar.Text = String.Format("{0} - {1}", Prod_Serv.Codigo_Prod_Serv, Prod_Serv.Nome_Prod_Serv))
        End If
    End Sub
    Private Async Sub Remarcar_Precos_Direto()
        ' An empty or Nothing result shows no dialog, and any other text is shown with focus
        ' returning to B_Remarcar.
        Dim Result = Await _Controlador.Remarcar_Precos_Async()
        If Not String.IsNullOrEmpty(Result) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Result, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Remarcar, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub
    Public Sub Exibir_Tela_Nova_Configuracao()
        ' DChecker is forced before the new-configuration panel opens, and Fator_Preco receives
        ' focus once the panel is shown.
        Me.DChecker.Forcar_Carregar(True)
        _UC_Remarca_Preco_Nova_Configuracao = New UC_Remarcacao_Preco_Geral_Nova_Configuracao(Me)
        Exibir_Tela(_UC_Remarca_Preco_Nova_Configuracao, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Sub() _UC_Remarca_Preco_Nova_Configuracao.Fator_Preco.Focus(), Nothing, True, Nothing)
    End Sub
    Public Sub Habilita_Botoes_Grid()
        With _UC_Remarca_Preco_Geral
            ' Outside Corporate mode PART_Adicionar is always enabled; in Corporate mode only for
            ' a stored row, so it is enabled at Ordem 7 and disabled on a new row at Ordem 0.
            If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = False Then

                .PART_Adicionar.IsEnabled = True

            ElseIf _Controlador.Linha.Ordem > 0 Then

                .PART_Adicionar.IsEnabled = True

            Else
                .PART_Adicionar.IsEnabled = False
            End If
        End With
    End Sub
    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log, Optional Detalhe_String As String = "")
        ' The detail defaults to the current row's Nome when Detalhe_String is empty, and each
        ' record carries the current row's Ordem and the current branch's Ordem.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Telas, Me.Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, Me.Controlador.Linha.Ordem, 0, If(Detalhe_String = "", Controlador.Linha.Nome, Detalhe_String), S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
End Class
