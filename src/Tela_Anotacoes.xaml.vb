#Region "Imports"

Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados

#End Region

''' <summary>
''' Tela de exibição dos dados
''' </summary>
Partial Public Class Tela_Anotacoes
    Implements ITela_Edicao_Local

#Region "Objetos"

    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            ' This same value identifies the screen for both audit logs and the help file.
            Return Enumerador.Tela_Origem_Logs.ESC_Anotacoes
        End Get
    End Property

    ''' <summary>
    ''' Tela principal para controle e pesquisa
    ''' </summary>
    Public Property Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Anotacoes, Anotacoes, Classe_Anotacoes, Tela_Anotacoes)

    ''' <summary>
    ''' Controlador com as regras de negócio para esta tabela
    ''' </summary>
    Public Property Controlador As Classe_Anotacoes

    ''' <summary>
    ''' Controle de permissões da anotação. Criado na primeira vez que for acessado
    ''' </summary>
    Public ReadOnly Property UC_Permissoes As UC_Permissoes(Of View_Anotacoes_Grupos, View_Anotacoes_Funcionarios)
        Get
            ' A Static local in an instance member is kept per screen instance, so each screen
            ' builds its own permissions control once. The first read of this property clears
            ' Grid_Permissoes and adds the control, wherever that read happens.
            Static _ucPermissoesCache As UC_Permissoes(Of View_Anotacoes_Grupos, View_Anotacoes_Funcionarios) = Nothing
            If _ucPermissoesCache Is Nothing Then
                _ucPermissoesCache = New UC_Permissoes(Of View_Anotacoes_Grupos, View_Anotacoes_Funcionarios)(Nothing, Tela_Raiz, Tela_Em_Si)
                Grid_Permissoes.Children.Clear()
                Grid_Permissoes.Children.Add(_ucPermissoesCache)
            End If
            Return _ucPermissoesCache
        End Get
    End Property

    ''' <summary>
    ''' Controle para checar as alterações da tela
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' Objeto que será setado o foco. Setado antes de cada validação de banco.
    ''' </summary>
    Private _Objeto_Foco As System.Windows.Controls.Control

    ''' <summary>
    ''' Guarda Usercontrol a qual pertence o objeto de foco 
    ''' </summary>
    Private _UC_Foco As String


    ''' <summary>
    ''' Exibição de mensagem de erro de gravação
    ''' </summary>
    Private WithEvents _Dialogo_Erro As Dialogo

    ''' <summary>
    ''' Guarda o estado do menu aberto ou fechado
    ''' </summary>
    Private _Menu_Aberto As Boolean = False

    ''' <summary>
    ''' Manipulador classe de impressão relatório de anotação
    ''' </summary>
    Private WithEvents Pesquisa_Anotacao As New Classe_Anotacoes_Relatorio

    ''' <summary>
    ''' Tela de aguarde para quando realiza consultas
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#End Region


#Region "Métodos Load do Formulário e Inicialização de Classes"

    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura

        'Recupera o controlador com as regras de negócio
        Tela_Busca = CType(Tela_Pai, Tela_Busca_Simples(Of S9DbContext, Anotacoes, Anotacoes, Classe_Anotacoes, Tela_Anotacoes))
        ' The cast fails if the parent screen was built with other type arguments.
        Controlador = Tela_Busca.Controlador

        'Inicia o checador de alteração de telas
        _DChecker = New DirtyChecker
        ' Only controls inside Grid_Conteudo are watched. Grid_Permissoes sits outside it, so
        ' changing permissions alone never enables B_Gravar.
        _DChecker.Container = Grid_Conteudo

    End Sub

    Private Sub Tela_Anotacoes_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Como esta tela possui controle de permissões AINDA precisa usar os eventos de loaded/unloaded
        Static _telaLoaded As Boolean = False
        If _telaLoaded Then Exit Sub
        _telaLoaded = True

        'Executas funções de inicialização
        Setar_Foco()

        'Inicia o monitoramento de alteração da tela 
        _DChecker.Start()

    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Imprimir.Click

        'Prepara o relatório
        Try
            ' The query is started first, and the report opens through the wait-screen call.
            ' Pesquisa_Anotacao_Pesquisa_Concluida hides the wait screen when the query ends. The
            ' catch hides it if starting fails.
            Pesquisa_Anotacao.Pesquisa_Anotacoes(Controlador.Linha.Ordem)
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Sub() Pesquisa_Anotacao.Abrir_Relatorio())

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Corpo_Texto, Nothing, B_Imprimir)
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
        End Try


    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ' Closing is cancelled when the user declines to drop unsaved changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")

    End Sub

    Public Sub B_Voltar_Click() Handles B_Voltar.click

        'Verifica a existência de alterações
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Exit Sub
        End If

        'Garante que a tela de segurança esteja fechada
        Mostra_Seguranca(True)

        'Impede clique duplo
        Me.IsEnabled = False

        'Remove a tela
        Tela_Busca.Remove_Tela()

    End Sub

    Private Sub Tela_Anotacoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.F2 Then

            e.Handled = True
            If B_Gravar.IsEnabled Then
                ' Moving focus to the button first takes focus away from the field being edited.
                ' Its LostFocus-bound value is then pushed to the row before Gravar runs.
                B_Gravar.Focus()
                B_Gravar.Gravar()
            End If

        End If

        If e.Key = Key.F5 Then

            e.Handled = True
            If B_Novo.IsEnabled Then B_Novo_Click()

        End If

        If e.Key = Key.F1 Then

            e.Handled = True
            Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

        End If

        If e.Key = Key.Escape Then

            e.Handled = True
            ' Escape goes through Fechar, which raises Antes_Fechar and so asks about unsaved
            ' changes.
            If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()

        End If

        If e.Key = Key.F11 Then

            e.Handled = True
            If B_Voltar.IsEnabled Then B_Voltar_Click()

        End If

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button follows the checker, so it is enabled only while there are unsaved
        ' changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Ajuda_Criptografar_Anotacoes_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Criptografar_Anotacoes.MouseUp

        'Se já foi mostrado, não mostra novamente
        Static _ajudaCriptografarAnotacoes As Ajuda_Criptografar_Anotacoes
        ' Only one help popup at a time. A new one is created only if none exists or the last one
        ' is already closing.
        If _ajudaCriptografarAnotacoes IsNot Nothing AndAlso _ajudaCriptografarAnotacoes.Situacao <> JaltaRioPopup_Situacao.Fechando Then Exit Sub

        'Mostra o ajudante
        _ajudaCriptografarAnotacoes = New Ajuda_Criptografar_Anotacoes
        _ajudaCriptografarAnotacoes.Mostrar(Me, B_Ajuda_Criptografar_Anotacoes, Nothing)

    End Sub

    Private Sub Titulo_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Titulo.LostFocus

        'Se estiver em modo edição não processa
        If Controlador.Linha.Ordem <> 0 Then Exit Sub

        'Se recuperou uma linha, busca o selecionado
        If Titulo.Text.Length = 0 Then
            Titulo.Mensagem_Atencao = ""
        Else
            If Controlador.Pesquisa_Titulo_Repetido(Titulo.Text) Then
                Titulo.Mensagem_Atencao = "Já existe uma anotação com este título."
            Else
                Titulo.Mensagem_Atencao = ""
            End If
        End If

    End Sub

#End Region


#Region "Métodos Botões"

    ''' <summary>
    ''' Botão 
    ''' </summary>
    Public Sub B_Novo_Click() Handles B_Novo.Click

        Mostra_Seguranca(True)
        Novo(True, 0)

    End Sub

    Public Function Novo(Optional Verificar_DChecker As Boolean = False, _
                        Optional ByVal Novo_Codigo As Object = 0, _
                        Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If Tela_Busca Is Nothing Then Return False

        'Se a tela ainda não tiver sido apresentada faz isso
        If Parent Is Nothing Then Tela_Busca.Exibe_Tela_Edicao()

        'Verifica a existência de alterações
        If Verificar_DChecker AndAlso Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            ' Returns False to the caller when the user keeps unsaved changes. Nothing is cleared
            ' in that case.
            Return False
        End If

        'Recupera o registro padrão e libera visualização
        Funcoes.Limpa_Mensagens_Erro(Me)
        B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar(True)

        'Pausa o checker durante o procedimento
        _DChecker.Pausado = True

        'Limpa lista
        Tela_Busca.Controlador.Nova_Linha()

        'Faz a mesma coisa com as segurancas
        UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = 0
        UC_Permissoes.Controlador_Escritorio_Seguranca.Limpa_Listas_Seguranca()
        ' A new note starts restricted to the current user. The True argument is passed with that
        ' entry.
        UC_Permissoes.Controlador_Escritorio_Seguranca.Adiciona_Funcionario(Ambiente.Usuario_Atual.Instancia.Ordem, True)

        ' The checker restarts only after the blank row and the current user's default permission
        ' are in place. Those defaults are applied while it is paused.
        _DChecker.Start()
        _DChecker.Pausado = False

        'Recupera o foco
        Setar_Foco()

        Return True

    End Function

    <DebuggerStepThrough()>
    Public Async Sub Editar(ByVal Ordem_Anotacao As Object, _
                     Optional ByVal Volta_Primeira_Aba As Boolean = True, _
                     Optional ByVal Procura_Codigo As Object = 0, _
                     Optional ByVal Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        Tela_Busca.Exibe_Tela_Edicao()

        ' Forcing the flag to open makes the call below always take the hiding branch. Loading a
        ' note therefore always disables and fades out the permissions panel, even if it was
        ' already closed.
        _Menu_Aberto = True
        Mostra_Seguranca()

        Controlador.Pesquisa_Codigo(Ordem_Anotacao)
        UC_Permissoes.Controlador_Escritorio_Seguranca.Forcar_Carregamento(Ordem_Anotacao)

        'Retira o foco dos campos para não tentar validar
        B_Voltar.Focus()
        For Each UC As Object In Grid_Conteudo.Children
            If TypeOf UC Is System.Windows.Controls.UserControl Then
                CType(UC, System.Windows.Controls.UserControl).Focus()
            End If
        Next
        ' A freshly loaded note counts as unchanged. From here B_Gravar is re-enabled only by
        ' DirtyChanged.
        B_Gravar.IsEnabled = False

        'Reinicia o monitoramento de alterações
        _DChecker.Start()
        _DChecker.Pausado = False

    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click

        'Verifica segurança para apagar
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Anotacoes", Seguranca.Classe_Segurancas.Tipo_Funcao.Apagar, B_Apagar) Then Exit Sub

        'Apresenta diálogo para confirmar a exclusão
        Dim Dialogo_Excluir As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
        AddHandler Dialogo_Excluir.Dialogo_Concluido, AddressOf HandleApagarConfirmado

    End Sub

    Private Sub HandleApagarConfirmado(d As Dialogo, args As Dialogo_Concluido_EventArgs)

        'Só apaga se selecionou sim
        If d.Botao_Selecionado = "Não" Then
            ' Answering "Não" only returns focus. The row and the checker are left untouched.
            B_Apagar.Focus()
            Exit Sub
        End If

        Try

            Dim Informacoes_Para_Log As String
            ' Ordem and Titulo are read before the delete, so the log text does not depend on what
            ' Apagar_Linha leaves in Linha. For example, Ordem 15 with Titulo "Reunião" gives "15
            ' - Reunião".
            Informacoes_Para_Log = Controlador.Linha.Ordem & " - " & Controlador.Linha.Titulo
            Controlador.Apagar_Linha()
            Grava_Log("Apagou registro: " & Informacoes_Para_Log, Funcoes_Util_Dados.Tipo_Log.Alteracao)

            'Reinicia o dirty checker
            _DChecker.Start()

            'Após apagar, redefine
            B_Novo_Click()

        Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
            ' Each exception type sends focus to a different button when its dialog closes.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , B_Voltar)

        Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, , , , , , , B_Apagar)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , B_Apagar)

        End Try

    End Sub

#End Region

#Region "Métodos Gerais"

    Public Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        ' The parameters are ignored, and focus always goes to Titulo.
        Titulo.Focus()
    End Sub

#End Region


#Region "Botões de Gravação"

    ''' <summary>
    ''' Tenta gravar. Controle fica aqui para ser macro para todas as abas
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        'Verifica segurança
        Dim Acao_Seguranca As Seguranca.Classe_Segurancas.Tipo_Funcao
        ' B_Gravar is the default focus target after an error dialog. It is replaced below only
        ' for the Título and Descrição fields.
        _Objeto_Foco = B_Gravar
        ' Ordem 0 means the row has never been saved, so the required permission is Inserir.
        ' Otherwise it is Alterar.
        If Tela_Busca.Controlador.Linha.Ordem = 0 Then
            Acao_Seguranca = Seguranca.Classe_Segurancas.Tipo_Funcao.Inserir
        Else
            Acao_Seguranca = Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar
        End If

        'Se não tiver permissão, cancela a operação
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Anotacoes", Acao_Seguranca, B_Gravar) Then
            ' Flagging the error tells B_Gravar the save did not happen.
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Try 'Variável para gravar erros
            Dim Codigo_Encontrado As Integer

            ' The lookup runs before the save, but a match never stops the save. The warning only
            ' appears after the row and its permissions are written.
            Codigo_Encontrado = Controlador.Pesquisa_Titulo_Repetido(Titulo.Text)

            Descricao.GetBindingExpression(JaltaRioRichTextBox.DocumentProperty).UpdateTarget()

            'Altera processos de cada uma das abas
            Tela_Busca.Controlador.Gravar_Linha()

            'Reinicia o dirty checker
            Funcoes.Limpa_Mensagens_Erro(Me)
            _DChecker.Start()

            'Atualiza
            '02/10/2014
            If UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios.Count > 0 Or UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Seguranca_Grupos.Count > 0 Then
                ' This is set after Gravar_Linha so a new note's permissions use the Ordem the row
                ' has after saving. When both lists are empty nothing is sent, and Ordem_Pai keeps
                ' its previous value.
                UC_Permissoes.Controlador_Escritorio_Seguranca.Ordem_Pai = Controlador.Linha.Ordem
                UC_Permissoes.Controlador_Escritorio_Seguranca.Atualiza_Grupos()
                UC_Permissoes.Controlador_Escritorio_Seguranca.Atualizar_Funcionarios()
            End If

            If Codigo_Encontrado Then
                Dim Mensagem_Erro As String
                Mensagem_Erro = "Já existe uma anotação com este título."
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, , , , , , , B_Novo)

                Titulo.Mensagem_Atencao = Mensagem_Erro
            End If

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            ' The button is re-enabled so the user can retry after fixing the field.
            B_Gravar.IsEnabled = True

            Select Case ex.Nome_Campo

                Case "Título"
                    _Objeto_Foco = Titulo
                    Titulo.Mensagem_Erro = ex.Message

                Case "Descrição"
                    _Objeto_Foco = Descricao
            End Select

            ' _Dialogo_Erro is declared WithEvents, so closing this dialog runs
            ' _Dialogo_Erro_Dialogo_Concluido and focuses _Objeto_Foco. The generic dialog below
            ' has no such handler.
            _Dialogo_Erro = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , _Objeto_Foco)

        Catch ex As Exception
            e.Ocorreu_Erro = True
            B_Gravar.IsEnabled = True

            Dim Ex_Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)

        End Try

    End Sub

    Private Sub _Dialogo_Erro_Dialogo_Concluido() Handles _Dialogo_Erro.Dialogo_Concluido

        _Objeto_Foco.Focus()

    End Sub

#End Region


#Region "Métodos Comuns de Todas as Telas"

#Region "Métodos Menus"

    Private Sub Menu_Opcoes_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        'Recupera o cabeçalho
        Select Case Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem))

            ' Each case must match what Retorna_Menu_Clicado returns for a header. An item with no
            ' matching case does nothing.
            Case "MENU_CONFIGURAR_CONTAGEM_REGISTROS"
                Dim Qtd_Registros = Controlador.Contar_Registros()
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Registros Gravados", "Quantidade de registros gravados por mim: " & Qtd_Registros, , , False, , Tamanhos_Dialogo_Modal.Corpo_Texto, , Titulo)

            Case "MENU_CONFIGURAR_CONTAGEM_REGISTROS_GRAVADOS_HOJE"
                Dim Qtd_Registros_hoje = Controlador.Contar_Registros_Gravados_Hoje()
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Registros Gravados", "Total de registros gravados por mim hoje: " & Qtd_Registros_hoje, , , False, , Tamanhos_Dialogo_Modal.Corpo_Texto, , Titulo)
        End Select

    End Sub

#End Region


#Region "Área de segurança"

    Private Sub Mostra_Seguranca(Optional Somente_Esconder As Boolean = False)

        'Se já estiver fechado e a chamada ocorreu para apenas esconder, não faz nada
        If Not _Menu_Aberto And Somente_Esconder Then Exit Sub

        Dim Animacao As New Storyboard

        'Alterna 
        If Not _Menu_Aberto Then
            'Aparecendo
            Animacao = CType(FindResource("Mostra_Permissoes"), Storyboard)

            UC_Permissoes.IsEnabled = True

            Dim Ao_Mostrar As EventHandler = Nothing
            Ao_Mostrar = Sub(s As Object, a As EventArgs)
                             RemoveHandler Animacao.Completed, Ao_Mostrar
                             'Burra essa maneira de setar o foco on a primeira linha, mas já estou realmente puto com essas animações todas
                             Call New Action(Sub()
                                                 UC_Permissoes.B_Adicionar_Usuario.Focus()
                                             End Sub).Invoke()

                         End Sub
            AddHandler Animacao.Completed, Ao_Mostrar
            _Menu_Aberto = True
            ' Tag tracks the button state: False while the panel is shown, True while hidden. This
            ' matches the XAML start of Tag="True" with Opacity 0.
            Botao_Seguranca.Tag = False

        Else
            'Sumindo
            Animacao = CType(FindResource("Esconde_Permissoes"), Storyboard)

            UC_Permissoes.IsEnabled = False
            _Menu_Aberto = False

            Dim Ao_Esconder As EventHandler = Nothing
            Ao_Esconder = Sub(s As Object, a As EventArgs)
                              RemoveHandler Animacao.Completed, Ao_Esconder
                              'Burra essa maneira de setar o foco on a primeira linha, mas já estou realmente puto com essas animações todas
                              Call New Action(Sub()
                                                  Titulo.Focus()
                                              End Sub).Invoke()

                          End Sub
            AddHandler Animacao.Completed, Ao_Esconder
            Botao_Seguranca.Tag = True

        End If

        Animacao.Begin()

    End Sub

    Private Sub Botao_Seguranca_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Botao_Seguranca.Click

        Mostra_Seguranca()

    End Sub

#End Region


#Region "Busca Lateral"

    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover

        'Se não estiver habilitado, não processa
        If Not Busca_Lateral.IsEnabled Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        'Verifica alterações
        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")

        'Se puder mover, desliga o monitoramento de alterações
        '31/10/2012 - Trouxe isso aqui para deixar o efeito de mover mais rápido. Antes tinha que aguardar a o repintar do fechar a aba
        If Not e.Cancelar_Mover Then
            ' The checker stays paused after a confirmed move and is started again by the next
            ' Novo or successful save.
            _DChecker.Pausado = True
        End If

    End Sub

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        'Se não tiver nada selecionado, não processa
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        'Não tenta recarregar o mesmo
        If Controlador.Linha.Ordem = DirectCast(Busca_Lateral.SelectedItem, Anotacoes).Ordem Then Exit Sub

        Editar(DirectCast(Busca_Lateral.SelectedItem, Anotacoes).Ordem, True, 0, False)

    End Sub

#End Region


#Region "Geral"

    Private Sub Pesquisa_Anotacao_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Pesquisa_Anotacao.Pesquisa_Concluida

        'Pesquisa
        e.Handled = True

        'Se ocorreu algum erro retorna ao programa com aviso
        If e.Exception IsNot Nothing Then
            ' When the error dialog closes, focus moves to the next element so keyboard use can
            ' continue.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, , , , , , , , Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
        End If

        'Ao final da consulta, fecha a janela de aguarde
        Modulo_Animacoes.Ocultar_Tela(Tela_Espera)

    End Sub

#End Region

    Public Sub Grava_Log(ByVal Descricao As String, _
                         ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)

        ' The record reference is Linha.Ordem as it stands when the log is written, which is after
        ' Apagar_Linha when called from the delete.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Escritorio, _
                                Tela_Enum, _
                                Tipo, _
                                Funcoes_Util_Dados.Nivel_Log.Baixo, _
                                Descricao, _
                                Controlador.Linha.Ordem, _
                                0, _
                                "", _
                                Ambiente.Filial_Atual.Instancia.Ordem, _
                                0, _
                                False)

    End Sub

#End Region

End Class
