' Code-behind for a WPF screen that edits one general-settings record, held by a
' Classe_Configuracoes_Gerais controller that is loaded in the constructor and bound as the
' DataContext. A DirtyChecker watching the content grid turns the save button on only while there
' are unsaved edits. The save button's validation event runs the permission check, saves, restarts
' the checker, shows a notice and writes a log entry. Required-field errors are mapped back to the
' offending control. The six employee lookup handlers each open a fresh employee search screen and
' copy the chosen employee's code, nickname and key into a matching detail object on the
' controller.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Arquivos_Ajuda
Imports S9_Utilitarios_Dados.Classe_Configuracoes_Gerais
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports JaltaRio_Funcoes.Teclado
''' <summary>
''' Loaded must run before any save or close, because it is what points _DChecker at Grid_Conteudo
''' and starts it.
''' </summary>
Public Class Tela_Configuracoes_Gerais
    ''' <summary>
    ''' Screen identifier passed to the help lookup on F1 and to Gravar_Log after a save; the
    ''' property lets a caller change it, and both uses read the current value.
    ''' </summary>
    Private _Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Configuracoes_Gerais
    Property Tela_Enum As Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
        Set(value As Tela_Origem_Logs)
            _Tela_Enum = value
        End Set
    End Property
    Dim WithEvents _Dialogo_Trocar_Computador As Dialogo
    ''' <summary>
    ''' WithEvents lets _DChecker_DirtyChanged drive B_Gravar.IsEnabled; the checker is configured
    ''' only in Loaded.
    ''' </summary>
    Private WithEvents _DChecker As New DirtyChecker
    ''' <summary>
    ''' Single controller for the whole screen: it is the binding source and owns the record and
    ''' every employee detail object the lookups fill.
    ''' </summary>
    Dim _Controlador_Configuracoes As New Classe_Configuracoes_Gerais
    Public Sub New()
        InitializeComponent()
        ' Loading runs before DataContext is assigned, so the bindings first see the
        ' already-loaded record; the empty string is passed straight to Pesquisar.
        _Controlador_Configuracoes.Pesquisar("")
        DataContext = _Controlador_Configuracoes
    End Sub
    ''' <summary>
    ''' Handled is set to True up front and reset only in Case Else, so F1, F2 and Escape are always
    ''' consumed, even when their target is disabled and nothing happens.
    ''' </summary>
    Private Sub Tela_Configuracoes_Gerais_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' While the Teclas_Sistema.KB key is held, the handler leaves with Handled still True, so
        ' every key press is swallowed and none of the shortcuts run.
        If Keyboard.PrimaryDevice.IsKeyDown(Teclas_Sistema.KB) Then
            Exit Sub
        End If
        Select Case e.Key
            Case Key.F1
                Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' B_Gravar is enabled only while the checker reports changes, so F2 on an unedited
                ' screen does nothing.
                If B_Gravar.IsEnabled Then
                    ' Focusing the button first takes focus away from the control being edited, so
                    ' a binding that updates on lost focus commits its value before Gravar(False)
                    ' starts the save.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.Escape
                ' Escape goes through Fechar, which raises Antes_Fechar, so the unsaved-changes
                ' prompt still applies.
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
    ''' <summary>
    ''' The Static variable keeps one popup reference across clicks. A new popup is built only when
    ''' none exists yet or the previous one reports Nao_Exibido. Repeated clicks while it is showing
    ''' therefore do not stack extra popups.
    ''' </summary>
    Private Sub B_Ajuda_Credito_Cliente_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Credito_Cliente.MouseUp
        Static Popup_Credito As Ajuda_Credito_Cliente_Todas_Filiais
        If Popup_Credito Is Nothing OrElse Popup_Credito.Situacao = JaltaRioPopup_Situacao.Nao_Exibido Then
            Popup_Credito = New Ajuda_Credito_Cliente_Todas_Filiais
            Popup_Credito.Mostrar(Me, B_Ajuda_Credito_Cliente, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Same single-instance pattern as the credit help popup, anchored to the password help button.
    ''' </summary>
    Private Sub B_Ajuda_Nao_Mostrar_Senha_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Nao_Mostrar_Senha.MouseUp
        Static Popup_Senha As Ajuda_Nao_Mostrar_Ajuda_Senha
        If Popup_Senha Is Nothing OrElse Popup_Senha.Situacao = JaltaRioPopup_Situacao.Nao_Exibido Then
            Popup_Senha = New Ajuda_Nao_Mostrar_Ajuda_Senha
            Popup_Senha.Mostrar(Me, B_Ajuda_Nao_Mostrar_Senha, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Same single-instance pattern, anchored to the branch-filter help button.
    ''' </summary>
    Private Sub B_AJuda_Somente_Mostrar_Filiais_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_AJuda_Somente_Mostrar_Filiais.MouseUp
        Static Popup_Filiais As Ajuda_Somente_Filiais_Funcionario_Acesso
        If Popup_Filiais Is Nothing OrElse Popup_Filiais.Situacao = JaltaRioPopup_Situacao.Nao_Exibido Then
            Popup_Filiais = New Ajuda_Somente_Filiais_Funcionario_Acesso
            Popup_Filiais.Mostrar(Me, B_AJuda_Somente_Mostrar_Filiais, Nothing)
        End If
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Copies the checker's dirty flag straight into the save button, so saving is possible
        ' exactly while there are unsaved edits.
        B_Gravar.IsEnabled = e.Dirty
    End Sub
    ''' <summary>
    ''' Runs when B_Gravar asks for validation. Setting e.Ocorreu_Erro tells the button the save
    ''' failed. ctrl_foco starts as B_Gravar and is moved only for the required-field cases, so it
    ''' decides where focus lands after the error dialog.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim vl_msg As String
        Dim ctrl_foco As Control = B_Gravar
        vl_msg = ""
        ' The permission requested depends on whether the record exists: Linha.Ordem = 0 asks for
        ' Inserir, any other value such as 5 asks for Alterar. A refusal leaves without reaching
        ' the dialog at the end of the method.
        If Not Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Configuracoes_Gerais",
                                                     If(_Controlador_Configuracoes.Linha.Ordem = 0, Classe_Segurancas.Tipo_Funcao.Inserir, Classe_Segurancas.Tipo_Funcao.Alterar),
                                                     B_Gravar, "", True) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If
        Try
            ' Everything after Gravar runs only if it did not throw. If it throws, the checker is
            ' not restarted, so the screen stays dirty and B_Gravar stays enabled for another try.
            _Controlador_Configuracoes.Gravar()
            ' Restarting the checker after a successful save mirrors the call in Loaded. The
            ' checker then tracks the controls as they stand after saving.
            _DChecker.Start()
            ' Clears the per-control error messages left by a previous failed attempt, such as the
            ' ones set on Versao or Combo_Tabel_Preco below.
            Funcoes.Limpa_Mensagens_Erro(Me)
            Exibir_Mensagem_Apos_Gravacao()
            ' The log entry is recorded as an Alteracao for the current branch, whether the
            ' permission check above asked for Inserir or Alterar.
            Gravar_Log(Modulo_Log.Cadastros_Gerais, Tela_Enum, Tipo_Log.Alteracao, Nivel_Log.Media, "Configuração Geral", 0, 0, "", Filial_Atual.Instancia.Ordem, 0, False)
            ' Leaving here skips the error dialog at the end, which is reached only through one of
            ' the Catch blocks.
            Exit Sub
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            vl_msg = ex.Message
            ' Only the field names "Versão" and "Tabela de Preços" are mapped to a control. Any
            ' other name still shows the message, but focus returns to B_Gravar and no control
            ' gets an inline error.
            Select Case ex.Nome_Campo
                Case "Versão"
                    ctrl_foco = Versao
                    Versao.Mensagem_Erro = ex.Message
                Case "Tabela de Preços"
                    ctrl_foco = Combo_Tabel_Preco
                    Combo_Tabel_Preco.Mensagem_Erro = ex.Message
            End Select
        Catch ex As Exception
            e.Ocorreu_Erro = True
            vl_msg = ex.Message
        End Try
        ' Shared exit for both Catch blocks: shows vl_msg in a medium modal dialog and then
        ' focuses ctrl_foco.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", vl_msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, ctrl_foco, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub
    ''' <summary>
    ''' WPF can raise Loaded again when the screen re-enters the visual tree. The Static flag keeps
    ''' the checker setup and the initial focus to a single run.
    ''' </summary>
    Private Sub Tela_Configuracoes_Gerais_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static vl_carregado As Boolean
        If vl_carregado Then Exit Sub
        vl_carregado = True
        ' The container must be set before Start, so the checker watches the controls inside
        ' Grid_Conteudo.
        _DChecker.Container = Grid_Conteudo
        _DChecker.Start()
        Mostrar_Senha.Focus()
    End Sub
    Private Sub _Dialogo_Trocar_Computador_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Trocar_Computador.Dialogo_Concluido
        ' Only the "Não" button is treated as a refusal; any other selected button assigns this
        ' machine's name.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
        ' My.Computer.Name is the local machine's name. It is written into the bound controller
        ' like any edit, and is stored only when the screen is saved.
        _Controlador_Configuracoes.COMPUTADOR_RESPONSAVEL_ATUALIZACAO_AUTOMATICA = My.Computer.Name
    End Sub
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when Confirma_Cancelar_Alteracoes returns False. The screen
        ' therefore closes when the checker allows it, for example when the user confirms leaving
        ' with the prompt text passed here.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub
    ''' <summary>
    ''' Notice shown after every successful save; focus goes to Mostrar_Senha when the dialog is
    ''' closed.
    ''' </summary>
    Private Sub Exibir_Mensagem_Apos_Gravacao()
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Algumas alterações somente terão efeito após fechar e abrir o Shop Control novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Mostrar_Senha, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub
    ''' <summary>
    ''' Same single-instance popup pattern, here for the help behind the warning icon.
    ''' </summary>
    Private Sub B_Icone_Atencao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Icone_Atencao.MouseUp
        Static Popup_Versao As Ajuda_Versao_Minima_Config
        If Popup_Versao Is Nothing OrElse Popup_Versao.Situacao = JaltaRioPopup_Situacao.Nao_Exibido Then
            Popup_Versao = New Ajuda_Versao_Minima_Config
            Popup_Versao.Mostrar(Me, B_Icone_Atencao, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Each click builds a new search screen and wires its handlers to that instance. Because
    ''' nothing is reused between clicks, the handlers added here never stack on an older screen.
    ''' </summary>
    Private Sub Funcionario1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario1.Clicou_Lupa
        Dim txtP_F As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        ' Photo loading is turned on only for the "Busca_Completa_Funcionarios" template;
        ' switching to either of the other two templates turns it off again.
        AddHandler txtP_F.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                txtP_F.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                            End Sub
        ' The filter is cleared before the three settings are applied, so the search lists active
        ' employees only, three per page, whatever the filter held before.
        With txtP_F.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        ' A Nothing selection ends the handler without touching the controller, so a search that
        ' returns no entity leaves Funcionario1 unchanged; Cancelado itself is not read.
        AddHandler txtP_F.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                                 If Entidade_Selecionada Is Nothing Then Exit Sub
                                                 ' Desabilita_Buscas is set True while the three
                                                 ' values are written and reset to False afterwards.
                                                 ' The code is Valor_Chave, the nickname is
                                                 ' Valor_Detalhe, and the employee's Ordem is
                                                 ' Valor_Salvar.
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1.Desabilita_Buscas = True
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1.Valor_Chave = Entidade_Selecionada.Codigo
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1.Valor_Salvar = Entidade_Selecionada.Ordem
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1.Desabilita_Buscas = False
                                             End Sub
        ' The field's current text is passed to the search screen, and Funcionario1 is also passed
        ' as another argument.
        txtP_F.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Funcionario1, Funcionario1.Text, Nothing, Funcionario1, False, True, True, True, True)
    End Sub
    ''' <summary>
    ''' Same flow as the Funcionario1 lookup, but the result fills Detalhe_Funcionario2 and the
    ''' search opens from Funcionario2.
    ''' </summary>
    Private Sub Funcionario2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario2.Clicou_Lupa
        Dim txtP_F As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler txtP_F.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                txtP_F.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                            End Sub
        With txtP_F.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        AddHandler txtP_F.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                                 ' Same Nothing check as the first lookup: with no
                                                 ' selected employee, Detalhe_Funcionario2 keeps its
                                                 ' previous values.
                                                 If Entidade_Selecionada Is Nothing Then Exit Sub
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2.Desabilita_Buscas = True
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2.Valor_Chave = Entidade_Selecionada.Codigo
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2.Valor_Salvar = Entidade_Selecionada.Ordem
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2.Desabilita_Buscas = False
                                             End Sub
        ' Funcionario2 and its current text are passed, so the search screen belongs to the second
        ' field.
        txtP_F.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Funcionario2, Funcionario2.Text, Nothing, Funcionario2, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Same flow again, filling Detalhe_Funcionario3 from the Funcionario3 field.
    ''' </summary>
    Private Sub Funcionario3_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario3.Clicou_Lupa
        Dim txtP_F As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler txtP_F.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                txtP_F.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                            End Sub
        With txtP_F.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        AddHandler txtP_F.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                                 ' With no selected employee, Detalhe_Funcionario3
                                                 ' keeps its previous values.
                                                 If Entidade_Selecionada Is Nothing Then Exit Sub
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3.Desabilita_Buscas = True
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3.Valor_Chave = Entidade_Selecionada.Codigo
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3.Valor_Salvar = Entidade_Selecionada.Ordem
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3.Desabilita_Buscas = False
                                             End Sub
        txtP_F.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Funcionario3, Funcionario3.Text, Nothing, Funcionario3, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Same lookup flow; the result goes to Detalhe_Funcionario1_Liberacao_Nuvem instead of the
    ''' plain employee detail.
    ''' </summary>
    Private Sub Funcionario1_Liberacao_Nuvem_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario1_Liberacao_Nuvem.Clicou_Lupa
        Dim txtP_F As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler txtP_F.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                txtP_F.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                            End Sub
        With txtP_F.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        AddHandler txtP_F.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                                 ' With no selected employee,
                                                 ' Detalhe_Funcionario1_Liberacao_Nuvem keeps its
                                                 ' previous values.
                                                 If Entidade_Selecionada Is Nothing Then Exit Sub
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1_Liberacao_Nuvem.Desabilita_Buscas = True
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1_Liberacao_Nuvem.Valor_Chave = Entidade_Selecionada.Codigo
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1_Liberacao_Nuvem.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1_Liberacao_Nuvem.Valor_Salvar = Entidade_Selecionada.Ordem
                                                 _Controlador_Configuracoes.Detalhe_Funcionario1_Liberacao_Nuvem.Desabilita_Buscas = False
                                             End Sub
        ' Funcionario1_Liberacao_Nuvem and its current text are passed when the search screen
        ' opens.
        txtP_F.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Funcionario1_Liberacao_Nuvem, Funcionario1_Liberacao_Nuvem.Text, Nothing, Funcionario1_Liberacao_Nuvem, False, True, True, True, True)
    End Sub
    ''' <summary>
    ''' Same lookup flow, filling Detalhe_Funcionario2_Liberacao_Nuvem.
    ''' </summary>
    Private Sub Funcionario2_Liberacao_Nuvem_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario2_Liberacao_Nuvem.Clicou_Lupa
        Dim txtP_F As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler txtP_F.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                txtP_F.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                            End Sub
        With txtP_F.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        AddHandler txtP_F.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                                 ' With no selected employee,
                                                 ' Detalhe_Funcionario2_Liberacao_Nuvem keeps its
                                                 ' previous values.
                                                 If Entidade_Selecionada Is Nothing Then Exit Sub
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2_Liberacao_Nuvem.Desabilita_Buscas = True
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2_Liberacao_Nuvem.Valor_Chave = Entidade_Selecionada.Codigo
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2_Liberacao_Nuvem.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2_Liberacao_Nuvem.Valor_Salvar = Entidade_Selecionada.Ordem
                                                 _Controlador_Configuracoes.Detalhe_Funcionario2_Liberacao_Nuvem.Desabilita_Buscas = False
                                             End Sub
        txtP_F.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Funcionario2_Liberacao_Nuvem, Funcionario2_Liberacao_Nuvem.Text, Nothing, Funcionario2_Liberacao_Nuvem, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Same lookup flow, filling Detalhe_Funcionario3_Liberacao_Nuvem.
    ''' </summary>
    Private Sub Funcionario3_Liberacao_Nuvem_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario3_Liberacao_Nuvem.Clicou_Lupa
        Dim txtP_F As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler txtP_F.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                txtP_F.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                            End Sub
        With txtP_F.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        AddHandler txtP_F.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                                 ' With no selected employee,
                                                 ' Detalhe_Funcionario3_Liberacao_Nuvem keeps its
                                                 ' previous values.
                                                 If Entidade_Selecionada Is Nothing Then Exit Sub
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3_Liberacao_Nuvem.Desabilita_Buscas = True
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3_Liberacao_Nuvem.Valor_Chave = Entidade_Selecionada.Codigo
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3_Liberacao_Nuvem.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3_Liberacao_Nuvem.Valor_Salvar = Entidade_Selecionada.Ordem
                                                 _Controlador_Configuracoes.Detalhe_Funcionario3_Liberacao_Nuvem.Desabilita_Buscas = False
                                             End Sub
        ' Funcionario3_Liberacao_Nuvem and its current text are passed when the search screen
        ' opens.
        txtP_F.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Funcionario3_Liberacao_Nuvem, Funcionario3_Liberacao_Nuvem.Text, Nothing, Funcionario3_Liberacao_Nuvem, False, True, True, True, True)
    End Sub
End Class
