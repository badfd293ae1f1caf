' Drives the employee edit screen. It connects a record controller, taken from the parent search
' screen, to a set of tab user controls, and it handles saving, deleting, copying and loading
' records. Every way of leaving or replacing the current record first asks about unsaved changes.
' Configura must run first, because Loaded, the buttons and the save path read the controller and
' tab fields it fills. Pending changes are tracked in three places: the DirtyChecker watching
' Grid_Host, the Existem_Alteracoes flag and the permissions controller's Permissoes_Alteradas;
' the prompts and Habilita_Gravar consult all three. Loading searches on a worker thread and
' returns to the UI through the Dispatcher.
#Region " Imports "

Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

#End Region

''' <summary>
''' Interaction logic for Tela_Funcionarios.xaml
''' </summary>
Partial Public Class Tela_Funcionarios
    Implements ITela_Edicao_Local

#Region "Propriedades"

    ''' <summary>
    ''' Identifies this screen to the help launcher opened by F1 and to Grava_Log, which stores it
    ''' as the origin of each log entry.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.TFuncionarios
        End Get
    End Property

    ''' <summary>
    ''' Raised only at the end of the UI callback queued by Editar, after focus has been placed for
    ''' the loaded record.
    ''' </summary>
    Private Event Editar_Terminou()

    Private Chama_Click_Menu_Item As Editar_TerminouEventHandler

    ''' <summary>
    ''' Configura copies this from the parent search screen's controller, so both screens act on the
    ''' same Linha.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Funcionarios

    Public Property Controlador() As Classe_Funcionarios
        Get
            Return _Controlador
        End Get
        Set(ByVal Valor As Classe_Funcionarios)
            _Controlador = Valor
        End Set
    End Property

    ''' <summary>
    ''' True while Editar is searching. Editar ignores re-entrant calls while it is set, and the
    ''' side list's Preparando_Para_Mover skips its prompt.
    ''' </summary>
    Private _Editando As Boolean = False
    Private _Espera_Circular_Editar As Espera_Circular

    ''' <summary>
    ''' Owner search screen, set once in Configura; Novo returns False while it is still Nothing.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Tab contents. Each is taken from Slider_Menu in Configura and given this screen as Tela_Pai,
    ''' so all stay Nothing until Configura runs.
    ''' </summary>
    Private _UC_Geral As UC_Funcionarios_Cadastrais
    Private _UC_Fotos As UC_Funcionarios_Fotos
    Private _UC_Operacoes As UC_Funcionarios_Operacoes
    Private _UC_Tabelas As UC_Funcionarios_Tab_Bloqueadas
    Private _UC_Caixas_Padrao As UC_Funcionarios_Caixas_Padrao
    Private _UC_Adicionais As UC_Funcionarios_Adicionais
    Private _UC_Filiais As UC_Funcionarios_Filiais
    Private _UC_Situacoes_OS As UC_Funcionarios_Situacoes_OS
    Private _UC_Permissoes_Nova_Versao As UC_Funcionarios_Permissoes_Nova_Versao
    Private _UC_Empresa As UC_Funcionarios_Empresa
    Private _UC_Historico As UC_Funcionarios_Historico
    Private _UC_Documento As UC_Funcionarios_Documentos

    Public ReadOnly Property UC_Adicionais As UC_Funcionarios_Adicionais
        Get
            Return _UC_Adicionais
        End Get
    End Property

    Public ReadOnly Property UC_Empresa As UC_Funcionarios_Empresa
        Get
            Return _UC_Empresa
        End Get
    End Property

    Public ReadOnly Property UC_Historico As UC_Funcionarios_Historico
        Get
            Return _UC_Historico
        End Get
    End Property

    Private _Inativo_Abaixado As Boolean = True
    ''' <summary>
    ''' Tracks whether the superuser panel is lowered, for Sobe_Superusuario; starting True lets the
    ''' first call play its storyboard.
    ''' </summary>
    Private _Super_Abaixado As Boolean = True

    ''' <summary>
    ''' Watches the controls under Grid_Host, which Configura assigns. Its DirtyChanged event drives
    ''' Habilita_Gravar. Start is called after each load, save, delete or new record so that the
    ''' current state becomes the clean baseline.
    ''' </summary>
    Public WithEvents DChecker As New DirtyChecker

    Private _Tela_Ultimos_Passos_Log As UC_Funcionarios_Ultimos_Passos_Log
    Private _Espera_Cinza As UserControl

    ''' <summary>
    ''' Search screen opened for the copy flow; WithEvents routes its Terminou_Pesquisa to
    ''' _Pesquisa_Funcionario_Terminou_Pesquisa.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Confirmation dialog for copying; WithEvents routes its answer to
    ''' _Dlg_Copiar_Dialogo_Concluido.
    ''' </summary>
    Private WithEvents _Dlg_Copiar As Dialogo

    ''' <summary>
    ''' Keeps, per element, the binding path removed by Remove_Binding so that Retorna_Binding can
    ''' restore it. Only the first path recorded for an element is kept.
    ''' </summary>
    Private _Dicionario_Bindings As New Dictionary(Of FrameworkElement, String)

    ''' <summary>
    ''' Change flag kept beside the DirtyChecker for changes it does not track. It is cleared on
    ''' save, on a new record and when the user agrees to discard.
    ''' </summary>
    Private _Existem_Alteracoes As Boolean

    ''' <summary>
    ''' Set after a new record is saved; B_Gravar_Gravado_Oculto reads it to decide whether to show
    ''' the copy help popup.
    ''' </summary>
    Private _Exibe_Ajuda As Boolean

    ''' <summary>
    ''' Becomes True the first time the help popup path runs and is never reset, so the popup
    ''' appears at most once per screen instance.
    ''' </summary>
    Private _Gravou_Primeiro As Boolean = False

    Public Property Existem_Alteracoes() As Boolean
        Get
            Return _Existem_Alteracoes
        End Get
        Set(ByVal value As Boolean)
            _Existem_Alteracoes = value
        End Set
    End Property

#End Region

#Region "Construtores"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Binds this screen to its parent search screen, and must run before the screen loads. The
    ''' controller is read from the parent first, because the tab controls, the Grid_Host
    ''' DataContext and the tab visibility rules all read it afterwards. Usar_Permissoes is switched
    ''' on before any record is loaded through this screen.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura

        _Tela_Pai = Tela_Pai

        _Controlador = _Tela_Pai.Controlador

        _Controlador.Usar_Permissoes = True

        ' Each tab control is fetched from the slider by its type and gets a back-reference so it
        ' can reach this screen's controller and helpers.
        _UC_Geral = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Cadastrais)()
        _UC_Geral.Tela_Pai = Me

        _UC_Fotos = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Fotos)()
        _UC_Fotos.Tela_Pai = Me

        _UC_Operacoes = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Operacoes)()
        _UC_Operacoes.Tela_Pai = Me

        _UC_Tabelas = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Tab_Bloqueadas)()
        _UC_Tabelas.Tela_Pai = Me

        _UC_Caixas_Padrao = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Caixas_Padrao)()
        _UC_Caixas_Padrao.Tela_Pai = Me

        _UC_Adicionais = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Adicionais)()
        _UC_Adicionais.Tela_Pai = Me

        _UC_Filiais = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Filiais)()
        _UC_Filiais.Tela_Pai = Me

        _UC_Situacoes_OS = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Situacoes_OS)()
        _UC_Situacoes_OS.Tela_Pai = Me

        _UC_Permissoes_Nova_Versao = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Permissoes_Nova_Versao)()
        _UC_Permissoes_Nova_Versao.Tela_Pai = Me

        _UC_Empresa = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Empresa)()
        _UC_Empresa.Tela_Pai = Me

        _UC_Historico = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Historico)()
        _UC_Historico.Tela_Pai = Me

        _UC_Documento = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Documentos)()
        _UC_Documento.Tela_Pai = Me

        ' Sets the binding source for every tab under Grid_Host; the DirtyChecker then watches the
        ' same tree.
        Grid_Host.DataContext = _Tela_Pai.Controlador

        DChecker.Container = Grid_Host

        ' Both animated panels start raised; Sobe_Superusuario only animates when _Super_Abaixado
        ' is True.
        Sobe_Desce_Inativo()
        Sobe_Superusuario()

        Configura_Menus_Visiveis()

    End Sub

    ''' <summary>
    ''' Hides each tab whose flag on the permission record is False. It only collapses tabs and
    ''' never shows them again, so a second call cannot restore a tab hidden earlier. For example,
    ''' ABA_FOTOS False collapses Aba_Fotos, while ABA_FILIAIS True leaves Aba_Filiais as the XAML
    ''' declares it.
    ''' </summary>
    Private Sub Configura_Menus_Visiveis()
        With _Controlador.Controlador_Funcionarios_Permissoes_Func
            'Aba Adicionais
            If .ABA_ADICIONAIS = False Then
                Aba_Adicionais.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Comissão
            If .ABA_COMISSAO = False Then
                Aba_Comissao.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Documentos
            If .ABA_DOCUMENTOS = False Then
                Aba_Documentos.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Empresa
            If .ABA_EMPRESA = False Then
                Aba_Empresa.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Filiais
            If .ABA_FILIAIS = False Then
                Aba_Filiais.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Fotos
            If .ABA_FOTOS = False Then
                Aba_Fotos.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Operações
            If .ABA_OPERACOES = False Then
                Aba_Operacoes.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Pessoais
            If .ABA_PESSOAIS = False Then
                Aba_Pessoais.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Segurança
            If .ABA_SEGURANCA = False Then
                Aba_Seguranca.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Situações OS
            If .ABA_SITUACOES_OS = False Then
                Aba_Situacoes_OS.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Tabelas
            If .ABA_TABELAS = False Then
                Aba_Tabelas.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Permissões
            If .ABA_PERMISSOES = False Then
                Aba_Permissoes_II.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Caixas
            If .ABA_CAIXAS = False Then
                Aba_Caixas.Visibility = Windows.Visibility.Collapsed
            End If

            'Aba Histórico
            If .ABA_HISTORICO = False Then
                Aba_Historico.Visibility = Windows.Visibility.Collapsed
            End If
        End With
    End Sub

#End Region

#Region "Eventos"

#Region "Botões"

    ''' <summary>
    ''' Starts the copy flow after three checks. A record must exist, since Ordem 0 means nothing
    ''' has been found or saved yet. The corporate feature flag must be on. Only then is the
    ''' confirmation dialog built. Its answer arrives in _Dlg_Copiar_Dialogo_Concluido through the
    ''' WithEvents field.
    ''' </summary>
    Private Sub B_Copiar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Copiar_Funcionario.Click

        If Controlador.Linha.Ordem = 0 Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, _UC_Geral.Codigo, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        If Ambiente.Seguranca.Habilita_Corporate = False Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, B_Copiar_Funcionario, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        _Dlg_Copiar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Copiar cadastro", "Essa opção copiará os dados cadastrais de um outro funcionário para o funcionário atual. Deseja continuar ?", New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Sim", Tamanhos_Dialogo_Modal.Peq_1, Nothing, Nothing, False, "", True, False)

    End Sub

    ''' <summary>
    ''' Leaves the edit screen through the parent, and Resultado True means stay. Resultado starts
    ''' as the negation of the checker's answer. If the checker lets the user go but
    ''' Existem_Alteracoes or Permissoes_Alteradas is still set, a second prompt runs, and 'Não'
    ''' there keeps the user on the screen. Disabling the screen before Remove_Tela blocks further
    ''' input while it is removed.
    ''' </summary>
    Public Sub B_Voltar_Click() Handles B_Voltar.Click

        Dim Resultado As Boolean

        Resultado = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If Not Resultado Then

            ' The checker only covers the controls it watches; this second check covers changes
            ' tracked outside it.
            If Me.Existem_Alteracoes OrElse (_Controlador.Controlador_Permissoes IsNot Nothing AndAlso _Controlador.Controlador_Permissoes.Permissoes_Alteradas) Then

                Resultado = Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", B_Voltar, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Peq_1) = "Não"

            End If

        End If

        If Resultado Then Exit Sub

        IsEnabled = False

        _Tela_Pai.Remove_Tela()

    End Sub

    ''' <summary>
    ''' Close guard using the same two-stage prompt as B_Voltar_Click. e.Cancelar receives
    ''' Resultado, so True keeps the screen open.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ' A VB Static local in an instance method lives as long as this instance. Once set, every
        ' later Antes_Fechar returns at once and leaves e.Cancelar untouched, so the prompt is not
        ' repeated after the user has agreed to close.
        Static _antesFecharConcluido As Boolean = False

        If _antesFecharConcluido Then Exit Sub

        Dim Resultado As Boolean

        Resultado = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If Resultado Then

            ' Resultado is True here, so this stores False and the next close asks again.
            _antesFecharConcluido = Not Resultado

        Else

            If Me.Existem_Alteracoes OrElse (_Controlador.Controlador_Permissoes IsNot Nothing AndAlso _Controlador.Controlador_Permissoes.Permissoes_Alteradas) Then

                Resultado = Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", B_Voltar, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Peq_1) = "Não"

            End If

            ' The flag is set only when the user agreed to leave. For example, answering 'Sim'
            ' makes Resultado False, the flag True and e.Cancelar False.
            _antesFecharConcluido = Not Resultado

        End If

        e.Cancelar = Resultado

    End Sub

    ''' <summary>
    ''' Passes True so that Novo asks about unsaved changes before clearing the screen.
    ''' </summary>
    Public Sub B_Novo_Click() Handles B_Novo.Click

        Novo(True)

    End Sub

    ''' <summary>
    ''' Shows the copy help popup once, after the saved indicator hides. It proceeds only when
    ''' Valida_Gravacao set _Exibe_Ajuda after saving a new record, and it flips both flags so later
    ''' saves skip it. The Static popup survives between calls. A new popup is created only when
    ''' none exists or the previous one is hidden, and only while the screen is visible.
    ''' </summary>
    Private Sub B_Gravar_Gravado_Oculto(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Gravar.Gravado_Oculto

        Static _ajudaCopiarCadastro As Ajuda_Copiar_Cadastro_Funcionarios

        If Not _Gravou_Primeiro Then

            If Not _Exibe_Ajuda Then
                Exit Sub
            End If

            _Gravou_Primeiro = True
            _Exibe_Ajuda = False

            If _ajudaCopiarCadastro Is Nothing OrElse _ajudaCopiarCadastro.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then

                If IsVisible Then

                    _ajudaCopiarCadastro = New Ajuda_Copiar_Cadastro_Funcionarios

                    _ajudaCopiarCadastro.Mostrar(Me, Grid_Ajuda_Copiar_Cadastro, Nothing)

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Save pipeline run by B_Gravar, in this order: permission check, code range check for new
    ''' records, capture of changed fields, Gravar_Linha, recent-list refresh, CPF copy, permissions
    ''' reset, new clean baseline, user messages, log entries. Any failure sets e.Ocorreu_Erro so
    ''' the button treats the save as failed. Each exception type picks the control to focus and,
    ''' where relevant, the tab to show.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Default focus target for error dialogs; the Catch blocks replace it with the field at
        ' fault.
        Dim Componente_Focar As System.Windows.Controls.Control = B_Novo

        Try

            Dim Novo_Codigo As Boolean

            ' Ordem 0 marks a row not yet stored. This decides between insert and update for the
            ' permission check, the range rule, the help popup and the logs.
            Novo_Codigo = Controlador.Linha.Ordem = 0

            ' The function type passed is 1 for a new record and 2 for an existing one. If the
            ' check fails, the save stops with the error flag set.
            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Funcionarios", CType(If(Novo_Codigo, 1, 2), Seguranca.Classe_Segurancas.Tipo_Funcao), B_Gravar, "", True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            If Novo_Codigo Then

                ' When the code-range limitation is on, a new code must lie between Minima and
                ' Maxima inclusive. For example, with a range of 100 to 199, code 200 is refused
                ' and nothing is saved.
                If Ambiente.Sistema.Habilita_Limitacao_Funcionario_Oticas_Telbelor Then

                    If Controlador.Linha.Codigo < Ambiente.Oticas_Telbelor_Funciomarios_Faixa.Minima OrElse Controlador.Linha.Codigo > Ambiente.Oticas_Telbelor_Funciomarios_Faixa.Maxima Then

                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", "O Código do funcionário informado está fora da faixa permitida.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, Componente_Focar, Nothing, "", TextAlignment.Center, False, True, False)

                        e.Ocorreu_Erro = True

                        Exit Sub

                    End If

                End If

                ' Keeps the recent-access list in step with the row's current name, matching
                ' entries by Ordem.
                Dim Ultimos_Acessos = (From Recente In Tela_Pai.Controlador_Recentes.Lista.Cast(Of Ultimos_Acessos)() Where Recente.Codigo_Inteiro = _Controlador.Linha.Ordem)

                If Ultimos_Acessos.Count > 0 Then

                    ' Both the in-memory entry and the stored access record get the name.
                    Ultimos_Acessos.First.Codigo_String = _Controlador.Linha.Nome

                    Tela_Pai.Controlador_Recentes.Grava_Acesso(_Controlador.Linha.Ordem, _Controlador.Linha.Nome)

                End If

            End If

            'Recupera as informações do estado atual das linhas resolvidas para montar o log manualmente
            Dim Vendedor_Modificado As Boolean
            Dim Tecnico_Modificado As Boolean
            Dim Inativo_Modificado As Boolean
            Dim Liberado_Modificado As Boolean
            Dim Filiais_Modificado As Boolean
            Dim Operacoes_Modificado As Boolean
            Dim Superusuario_Modificado As Boolean
            Dim Tabelas_Bloqueadas_Modificado As Boolean
            Dim Justificar_Caixas_Padrao_Modificado As Boolean
            Dim Permissoes_Modificado As Boolean

            ' The modified flags are read from the change trackers before Gravar_Linha, while the
            ' pending edits are still marked, and they feed the per-field log lines written after
            ' the save. Every flag stays False when detailed logging is off.
            If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then

                ' Finds the tracker entry for this exact row; FirstOrDefault leaves the flags
                ' False if the row is not tracked.
                Dim Verifica_Entrada = From Linha_Original In _Controlador.Contexto_Linha.ChangeTracker.Entries() Where Linha_Original.Entity.Equals(_Controlador.Linha)

                Dim Entrada = Verifica_Entrada.FirstOrDefault

                If Entrada IsNot Nothing Then

                    Vendedor_Modificado = Entrada.Property("Vendedor").IsModified
                    Tecnico_Modificado = Entrada.Property("Tecnico").IsModified
                    Inativo_Modificado = Entrada.Property("Inativo").IsModified
                    Liberado_Modificado = Entrada.Property("Liberado").IsModified
                    Superusuario_Modificado = Entrada.Property("Superusuario").IsModified
                    Filiais_Modificado = Entrada.Property("Filial_Todas").IsModified
                    Operacoes_Modificado = Entrada.Property("Operacoes_Limitadas").IsModified

                End If

                If Controlador.Controlador_Tabelas Is Nothing = False Then
                    ' Any Modified entry in the child list's own context counts as a change to the
                    ' whole list.
                    Tabelas_Bloqueadas_Modificado = Controlador.Controlador_Tab_Bloqueadas.Contexto_Lista.ChangeTracker.Entries.Where(Function(F) F.State = EntityState.Modified).Count > 0
                End If

                If Controlador.Controlador_Caixas_Padrao Is Nothing = False Then
                    Justificar_Caixas_Padrao_Modificado = Controlador.Controlador_Caixas_Padrao.Contexto_Lista.ChangeTracker.Entries.Where(Function(F) F.State = EntityState.Modified).Count > 0
                End If

                If Controlador.Controlador_Permissoes Is Nothing = False Then
                    Permissoes_Modificado = Controlador.Controlador_Permissoes.Contexto_Lista.ChangeTracker.Entries.Where(Function(F) F.State = EntityState.Modified).Count > 0
                End If

            End If

            ' The actual write; exceptions raised here land in the Catch blocks below.
            _Tela_Pai.Controlador.Gravar_Linha()

            ' For an existing record, the recent list is refreshed after the save, once the stored
            ' name is final; Tela_Pai is checked first.
            If Not Novo_Codigo Then

                If Tela_Pai IsNot Nothing Then

                    Dim Ultimos_Acessos = (From Recente In Tela_Pai.Controlador_Recentes.Lista.Cast(Of Ultimos_Acessos)() Where Recente.Codigo_Inteiro = Controlador.Linha.Ordem)

                    If Ultimos_Acessos.Any Then

                        Ultimos_Acessos.First.Codigo_String = Controlador.Linha.Nome

                        Tela_Pai.Controlador_Recentes.Grava_Acesso(Controlador.Linha.Ordem, Controlador.Linha.Nome)

                    End If

                End If

            End If

            ' Arms the one-time help popup shown when the saved indicator hides.
            If Novo_Codigo Then

                _Exibe_Ajuda = True

            End If

            ' An empty formatted CPF is stored as 0; otherwise the formatted text is assigned to
            ' Linha.CPF.
            If _UC_Documento.CPF.Retorna_Texto_Formatado = "" Then
                Controlador.Linha.CPF = 0
            Else
                Controlador.Linha.CPF = _UC_Documento.CPF.Retorna_Texto_Formatado
            End If

            ' Resets the permissions controller's validation list after a successful save.
            If Controlador.Controlador_Permissoes IsNot Nothing Then
                Controlador.Controlador_Permissoes.Inicia_Lista_Validacao_Permissoes_Funcionarios()
            End If

            ' Clears the extra flag and makes the saved state the new DirtyChecker baseline, so
            ' B_Gravar stays disabled until the next edit.
            Existem_Alteracoes = False

            DChecker.Start()

            ' Collects warnings left on Nome and Apelido. With both present, the text is Nome's
            ' warning, a blank line, then Apelido's warning. With only Apelido, it is that warning
            ' alone.
            Dim Mensagem_Apos_Gravacao As String = String.Empty

            If _UC_Geral.Nome.Mensagem_Atencao <> String.Empty Then
                Mensagem_Apos_Gravacao = _UC_Geral.Nome.Mensagem_Atencao
            End If

            If _UC_Geral.Apelido.Mensagem_Atencao <> String.Empty Then
                Mensagem_Apos_Gravacao = If(Not String.IsNullOrEmpty(Mensagem_Apos_Gravacao), Mensagem_Apos_Gravacao & vbNewLine & vbNewLine, Mensagem_Apos_Gravacao) & _UC_Geral.Apelido.Mensagem_Atencao
            End If

            ' When warnings exist, the general notice is passed as the dialog's completion
            ' callback, so it appears after the user closes the warnings. Otherwise it shows at
            ' once.
            If Mensagem_Apos_Gravacao <> String.Empty Then

                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Apos_Gravacao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, _UC_Geral.Nome, AddressOf Exibir_Mensagem_Apos_Gravacao, "", TextAlignment.Center, False, True, False)

            Else

                Me.Exibir_Mensagem_Apos_Gravacao()

            End If

            ' A saved record's code can no longer be edited, and the tabs locked for a new record
            ' are re-enabled.
            _UC_Geral.Codigo.IsEnabled = False

            Slider_Menu.Habilita_Desabilita_Items(True, Nothing)

            ' Writes one insert or update entry. Per-field lines are added only on updates, and
            ' only for the flags captured before the save.
            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then

                Dim Complemento As String = " - Código " & Controlador.Linha.Codigo

                If Novo_Codigo Then

                    Grava_Log("Gravou um novo registro" & Complemento, Funcoes_Util_Dados.Tipo_Log.Insercao)

                Else

                    Grava_Log("Alterou um registro" & Complemento, Funcoes_Util_Dados.Tipo_Log.Alteracao)

                    If Vendedor_Modificado Then Grava_Log("Alterou propriedade 'Vendedor'. Valor: " & IIf(Controlador.Linha.Vendedor, "Sim", "Não") & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Tecnico_Modificado Then Grava_Log("Alterou propriedade 'Técnico'. Valor: " & IIf(Controlador.Linha.Tecnico, "Sim", "Não") & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Inativo_Modificado Then Grava_Log("Alterou propriedade 'Inativo'. Valor: " & IIf(Controlador.Linha.Inativo, "Sim", "Não") & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Liberado_Modificado Then Grava_Log("Alterou propriedade 'Liberado'. Valor: " & IIf(Controlador.Linha.Liberado, "Sim", "Não") & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Superusuario_Modificado Then Grava_Log("Alterou propriedade 'Superusuário'. Valor: " & IIf(Controlador.Linha.Superusuario, "Sim", "Não") & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Filiais_Modificado Then Grava_Log("Alterou propriedade 'O funcionário pode utilizar somente as filias aqui definidas'. Valor: " & IIf(Controlador.Linha.Filial_Todas, "Sim", "Não") & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Operacoes_Modificado Then Grava_Log("Alterou propriedade 'O funcionário pode utilizar somente as operações aqui definidas'. Valor: " & IIf(Controlador.Linha.Operacoes_Limitadas, "Sim", "Não") & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Tabelas_Bloqueadas_Modificado Then Grava_Log("Alterou as permissões das tableas de preço. Código:  " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Justificar_Caixas_Padrao_Modificado Then Grava_Log("Alterou os caixas padrão por filiais. Código:  " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)
                    If Permissoes_Modificado Then Grava_Log("Alterou permissões", Funcoes_Util_Dados.Tipo_Log.Alteracao_Complemento)

                End If

            End If

            ' Second log channel, written whether or not Gravar_Log is on.
            If Novo_Codigo Then

                Log.Escrever([Enum].Modulo.SISTEMA, [Enum].Telas.Funcionarios, [Enum].Escrever_Gravar, "Gravou o registro " & Controlador.Linha.Codigo)

            Else

                Log.Escrever([Enum].Modulo.SISTEMA, [Enum].Telas.Funcionarios, [Enum].Escrever_Gravar, "Alterou o registro " & Controlador.Linha.Codigo)
            End If


        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' A required field was blank. B_Gravar is re-enabled and the matching field is marked:
            ' Código, Nome or Apelido get the message, while Senha only moves focus to the
            ' new-password button. The first tab is selected again once the dialog closes.
            e.Ocorreu_Erro = True

            B_Gravar.IsEnabled = True

            If Ex.Nome_Campo = "Código" Then
                Componente_Focar = _UC_Geral.Codigo
                _UC_Geral.Codigo.Mensagem_Erro = Ex.Message
            End If

            If Ex.Nome_Campo = "Nome" Then
                Componente_Focar = _UC_Geral.Nome
                _UC_Geral.Nome.Mensagem_Erro = Ex.Message
            End If

            If Ex.Nome_Campo = "Senha" Then
                Componente_Focar = _UC_Geral.B_Nova_Senha
            End If

            If Ex.Nome_Campo = "Apelido" Then
                Componente_Focar = _UC_Geral.Apelido
                _UC_Geral.Apelido.Mensagem_Erro = Ex.Message
            End If

            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, Componente_Focar, False, "", True, False)
            AddHandler Dlg.Dialogo_Concluido,
                Sub(d As Dialogo, Argumentos As Dialogo_Concluido_EventArgs)
                    If Slider_Menu.SelectedIndex <> 0 Then
                        Slider_Menu.SelectedIndex = 0
                    End If
                End Sub

        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

            ' An invalid limit setting. Nome_Campo selects both the field and the tab to show.
            ' Unknown names fall back to the cadastral tab and the B_Novo default focus. After the
            ' dialog closes, the slider selects that tab's control and focuses the field.
            e.Ocorreu_Erro = True

            Dim MenuFoco As JaltaRioSliderItem = Aba_Cadastrais

            Select Case Ex.Nome_Campo
                Case "Limitar Situações"
                    Componente_Focar = _UC_Situacoes_OS.Situacoes_Permitidas
                    MenuFoco = Aba_Situacoes_OS
                Case "Limitar Operações"
                    Componente_Focar = _UC_Operacoes.Operacoes_Permitidas
                    MenuFoco = Aba_Operacoes
                Case "Limitar Filiais"
                    Componente_Focar = _UC_Filiais.Filiais_Permitidas
                    MenuFoco = Aba_Filiais
            End Select

            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, Componente_Focar, False, "", True, False)
            AddHandler Dlg.Dialogo_Concluido,
                Sub(d As Dialogo, Argumentos As Dialogo_Concluido_EventArgs)
                    Slider_Menu.Seleciona_UserControl(Of UserControl)(MenuFoco.UserControl, Componente_Focar)
                End Sub

        Catch Ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada

            ' Duplicate key: the message goes both onto the code field and into a dialog that
            ' focuses it.
            e.Ocorreu_Erro = True

            _UC_Geral.Codigo.Mensagem_Erro = Ex.Frase_Geral_Codigo

            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Frase_Geral_Codigo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, _UC_Geral.Codigo, False, "", True, False)

        Catch Ex As Exception

            ' Any other failure shows its message and focuses the current Componente_Focar.
            e.Ocorreu_Erro = True

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, Componente_Focar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Enables B_Gravar when any of the three change sources reports a change. It runs on each
    ''' DirtyChanged event and whenever it is called directly.
    ''' </summary>
    Public Sub Habilita_Gravar() Handles DChecker.DirtyChanged
        B_Gravar.IsEnabled = DChecker.IsDirty Or Me.Existem_Alteracoes Or (_Tela_Pai.Controlador.Controlador_Permissoes IsNot Nothing AndAlso _Tela_Pai.Controlador.Controlador_Permissoes.Permissoes_Alteradas)
    End Sub

#Region "Busca Lateral"

    ''' <summary>
    ''' Asks about unsaved changes before the side list moves to another record; e.Cancelar_Mover
    ''' True keeps the current record. The prompt is skipped while Editar runs.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover

        If _Editando Then Exit Sub

        Dim Resultado As Boolean

        Resultado = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If Not Resultado Then

            If Me.Existem_Alteracoes OrElse (_Controlador.Controlador_Permissoes IsNot Nothing AndAlso _Controlador.Controlador_Permissoes.Permissoes_Alteradas) Then

                ' 'Sim' discards: both extra flags are cleared, so a later second-stage check
                ' finds nothing pending for this move.
                If Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", Busca_Lateral, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Peq_1) = "Não" Then
                    Resultado = True
                Else
                    If _Controlador.Controlador_Permissoes IsNot Nothing Then
                        _Controlador.Controlador_Permissoes.Permissoes_Alteradas = False
                    End If
                    Existem_Alteracoes = False
                End If

            End If

        End If

        e.Cancelar_Mover = Resultado

    End Sub

    ''' <summary>
    ''' Loads the record picked in the side list, after the same two-stage prompt. Editar runs only
    ''' when an item is selected, the user did not choose to stay, and the item's Ordem differs from
    ''' the loaded row's. For example, reselecting the record already open does nothing. Editar is
    ''' asked to search by Ordem and to keep the current tab.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        Dim Resultado As Boolean

        Resultado = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If Not Resultado Then

            If Me.Existem_Alteracoes OrElse (_Controlador.Controlador_Permissoes IsNot Nothing AndAlso _Controlador.Controlador_Permissoes.Permissoes_Alteradas) Then

                If Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", Busca_Lateral, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Peq_1) = "Não" Then
                    Resultado = True
                Else
                    If _Controlador.Controlador_Permissoes IsNot Nothing Then
                        _Controlador.Controlador_Permissoes.Permissoes_Alteradas = False
                    End If
                    Existem_Alteracoes = False
                End If

            End If

        End If

        If Busca_Lateral.SelectedIndex <> -1 AndAlso Resultado = False AndAlso Controlador.Linha.Ordem <> CType(Busca_Lateral.SelectedItem, Funcionarios).Ordem Then

            Editar(CType(Busca_Lateral.SelectedItem, Funcionarios).Ordem, False, , True)

            ' Focus is set here only for a first selection, when no previous item was removed.
            If e.RemovedItems.Count = 0 Then
                Setar_Foco(CType(Busca_Lateral.SelectedItem, Funcionarios).Ordem)
            End If

        End If

    End Sub

#End Region

#Region "Tela e Slider"

    ''' <summary>
    ''' Applies the code-range limitation on every Loaded event, then runs the rest only once per
    ''' instance through the Static flag. It relies on Configura having set _Controlador and the tab
    ''' controls.
    ''' </summary>
    Private Sub Tela_Funcionarios_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        If Ambiente.Sistema.Habilita_Limitacao_Funcionario_Oticas_Telbelor Then

            _Controlador.Linha.Filial_Todas = False
            _UC_Filiais.Filiais_Permitidas.IsEnabled = False

        End If

        Static _loadedConcluido As Boolean = False

        If _loadedConcluido Then Exit Sub

        _loadedConcluido = True

        Setar_Foco(0)

        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        ' The state right after loading becomes the clean baseline.
        DChecker.Start()

        Existem_Alteracoes = False

        ' Unpauses the DirtyChecker each time the history search finishes.
        AddHandler _Controlador.Controlador_Historico.Pesquisa_Concluida, Sub() DChecker.Pausado = False

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts. With Ctrl held, only Ctrl+P acts: it asks for the next code while the
    ''' code field is still editable. Without Ctrl, F2 saves, F5 starts a new record with the
    ''' unsaved prompt, F1 opens help, F11 acts as the back button, and Escape closes through the
    ''' control buttons, which raises Antes_Fechar. F2, F5 and F11 check their button's IsEnabled,
    ''' so a disabled action cannot be triggered from the keyboard.
    ''' </summary>
    Private Sub Tela_Funcionarios_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        If JaltaRio_Funcoes.Teclado.IsKeyDown(Keyboard.PrimaryDevice, JaltaRio_Funcoes.Teclado.Teclas_Sistema.Tecla_CTRL) Then

            Select Case e.Key

                Case Key.P

                    If _UC_Geral.Codigo.IsEnabled Then
                        _UC_Geral.Codigo_Clicou_Proximo_Codigo()
                    End If

            End Select

        Else

            Select Case e.Key

                Case Key.F2

                    e.Handled = True

                    If B_Gravar.IsEnabled Then
                        B_Gravar.Focus()
                        B_Gravar.Gravar(False)
                    End If

                Case Key.F5

                    e.Handled = True

                    If B_Novo.IsEnabled Then
                        Novo(True)
                    End If

                Case Key.F1

                    e.Handled = True

                    Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

                Case Key.F11

                    e.Handled = True

                    If B_Voltar.IsEnabled Then
                        B_Voltar_Click()
                    End If

                Case Key.Escape

                    e.Handled = True

                    Botoes_Controle_Tela.Fechar()

            End Select

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Refreshes the five photo slots from the controller. Every slot is cleared first, so a record
    ''' with fewer photos shows no image left over from the previous record. Indexes 0 to 4 map to
    ''' the main image and the four alternatives, and a photo is converted only when its byte array
    ''' is not empty.
    ''' </summary>
    Private Sub Busca_Fotos()

        Dim Conversor_Imagem As New System.Windows.Media.ImageSourceConverter
        Dim Imagem_Bytes As Object = New Object

        _UC_Fotos.Imagem_Principal.Imagem = Nothing
        _UC_Fotos.Imagem_Alternativa1.Imagem = Nothing
        _UC_Fotos.Imagem_Alternativa2.Imagem = Nothing
        _UC_Fotos.Imagem_Alternativa3.Imagem = Nothing
        _UC_Fotos.Imagem_Alternativa4.Imagem = Nothing

        If _Tela_Pai.Controlador.Retorna_Foto(0, 0).Length > 0 Then
            Imagem_Bytes = Conversor_Imagem.ConvertFrom(_Tela_Pai.Controlador.Retorna_Foto(0, 0))
            If Imagem_Bytes IsNot Nothing Then
                _UC_Fotos.Imagem_Principal.Imagem = Imagem_Bytes
            End If
        End If

        If _Tela_Pai.Controlador.Retorna_Foto(1, 0).Length > 0 Then
            Imagem_Bytes = Conversor_Imagem.ConvertFrom(_Tela_Pai.Controlador.Retorna_Foto(1, 0))
            If Imagem_Bytes IsNot Nothing Then
                _UC_Fotos.Imagem_Alternativa1.Imagem = Imagem_Bytes
            End If
        End If

        If _Tela_Pai.Controlador.Retorna_Foto(2, 0).Length > 0 Then
            Imagem_Bytes = Conversor_Imagem.ConvertFrom(_Tela_Pai.Controlador.Retorna_Foto(2, 0))
            If Imagem_Bytes IsNot Nothing Then
                _UC_Fotos.Imagem_Alternativa2.Imagem = Imagem_Bytes
            End If
        End If

        If _Tela_Pai.Controlador.Retorna_Foto(3, 0).Length > 0 Then
            Imagem_Bytes = Conversor_Imagem.ConvertFrom(_Tela_Pai.Controlador.Retorna_Foto(3, 0))
            If Imagem_Bytes IsNot Nothing Then
                _UC_Fotos.Imagem_Alternativa3.Imagem = Imagem_Bytes
            End If
        End If

        If _Tela_Pai.Controlador.Retorna_Foto(4, 0).Length > 0 Then
            Imagem_Bytes = Conversor_Imagem.ConvertFrom(_Tela_Pai.Controlador.Retorna_Foto(4, 0))
            _UC_Fotos.Imagem_Alternativa4.Imagem = Imagem_Bytes
        End If

    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Deletes the current row after confirmation. An Ordem of 1 or less is refused, which includes
    ''' an unsaved row with Ordem 0. The deletion happens in the Confirmou_Exclusao handler, which
    ''' runs only if the user confirms.
    ''' </summary>
    Private Sub B_Apagar_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Apagar.Click

        If Controlador.Linha.Ordem <= 1 Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Esse funcionário não pode ser apagado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Dim Tela_Confirmacao As New Tela_Confirmar_Apagar

        AddHandler Tela_Confirmacao.Confirmou_Exclusao,
            Sub()
                Dim CodFunc As Integer
                Dim LogApaga As String
                Try

                    'Log
                    CodFunc = _Tela_Pai.Controlador.Linha.Codigo
                    ' Code and description are captured before Apagar_Linha, because the log lines
                    ' need the values of the row being deleted.
                    LogApaga = "Ordem:" & _Tela_Pai.Controlador.Linha.Ordem & " Código:" & _Tela_Pai.Controlador.Linha.Codigo & " Nome:" & _Tela_Pai.Controlador.Linha.Nome & " Apelido:" & _Tela_Pai.Controlador.Linha.Apelido

                    _Tela_Pai.Controlador.Apagar_Linha()
                    Grava_Log("Apagou registro: " & CodFunc, Funcoes_Util_Dados.Tipo_Log.Delecao)

                    'Log
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.SISTEMA, S9_Classe_Dados.Util.Log.Enum.Telas.Funcionarios, S9_Classe_Dados.Util.Log.Enum.Escrever_Apagar, LogApaga)

                    ' Resets the baseline and the flag so that neither the checker nor
                    ' Existem_Alteracoes makes the following Novo prompt about the deleted row.
                    _DChecker.Start()

                    Me.Existem_Alteracoes = False

                    B_Novo_Click()

                Catch Ex As Exception

                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                End Try

            End Sub

        ' Shows the confirmation; the handler above performs the delete.
        Tela_Confirmacao.Mostar(Tela_Raiz, Tela_Em_Si, "Funcionarios", B_Apagar, True)

    End Sub

#Region " Entrada "

    ''' <summary>
    ''' Notice shown after every successful save, either directly or as the callback of the warnings
    ''' dialog.
    ''' </summary>
    Private Sub Exibir_Mensagem_Apos_Gravacao()
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Algumas alterações somente terão efeito após fechar e abrir o Shop Control novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub
#End Region

#Region "Métodos interface com Tela"

#Region " Novo "

    ''' <summary>
    ''' Clears the screen for a new record. It returns False without changes when there is no parent
    ''' screen or when the user chooses to keep unsaved changes. With Novo_Codigo 0, a new row is
    ''' created on the first tab, the other tabs are disabled and a fresh baseline is taken. A
    ''' non-zero code such as 57 keeps the current row, writes 57 into Codigo and leaves the checker
    ''' unrestarted.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If _Tela_Pai Is Nothing Then Return False

        If Verificar_DChecker Then

            Dim Resultado As Boolean

            Resultado = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

            If Not Resultado Then

                If Me.Existem_Alteracoes OrElse (_Controlador.Controlador_Permissoes IsNot Nothing AndAlso _Controlador.Controlador_Permissoes.Permissoes_Alteradas) Then

                    Resultado = Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", B_Novo, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Peq_1) = "Não"

                End If

            End If

            If Resultado Then
                Return False
            Else
                Me.Existem_Alteracoes = False
            End If

        End If

        Funcoes.Limpa_Mensagens_Erro(Me)

        B_Gravar.Ocultar_Gravado()

        Busca_Lateral.Limpar(True)

        _UC_Geral.Codigo.IsEnabled = True

        ' Novo_Codigo is Object, so this comparison is late-bound. Pausing stops the checker from
        ' reacting while the row is swapped; it is unpaused further down.
        If Novo_Codigo = 0 Then

            DChecker.Pausado = True

            _Tela_Pai.Controlador.Nova_Linha()

            Slider_Menu.SelectedIndex = 0

            Slider_Menu.Habilita_Desabilita_Items(Of UC_Funcionarios_Cadastrais)(False, Nothing)

        End If

        ' Runs in both cases; with the default 0, the new row's code is 0.
        _Tela_Pai.Controlador.Linha.Codigo = Novo_Codigo

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        ' Shows the edit screen through the parent when this screen has no parent element yet.
        If Parent Is Nothing Then
            _Tela_Pai.Exibe_Tela_Edicao()
        End If

        DChecker.Pausado = False

        Foto_Cabecalho.Imagem = Nothing

        Foto_Padrao.Visibility = Windows.Visibility.Visible

        ' A PasswordBox's Password is not a dependency property and cannot be bound, so the row's
        ' Senha is copied in by hand.
        _UC_Geral.Senha.Password = _Senha

        Sobe_Desce_Inativo()

        Sobe_Superusuario()

        If Novo_Codigo = 0 Then

            If _Controlador.Controlador_Permissoes IsNot Nothing Then
                _Controlador.Controlador_Permissoes.Inicia_Lista_Validacao_Permissoes_Funcionarios()
            End If

            Existem_Alteracoes = False
            DChecker.Start()

        End If

        Return True

    End Function

#End Region

#Region " Editar "

    ''' <summary>
    ''' Loads the record found by Valor_Localizar. Being an Async Sub, it returns to its caller at
    ''' the first Await. Re-entrant calls return at once while _Editando is set. Saving is disabled
    ''' and the checker paused during the search. Acha1 runs on a worker thread, and any UI work it
    ''' triggers goes through Dispatcher.BeginInvoke. If nothing is found and Procura_Codigo is 0, a
    ''' blank row is created and the user is told.
    ''' </summary>
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        If _Editando Then Exit Sub

        _Editando = True

        B_Gravar.IsEnabled = False

        DChecker.Pausado = True

        If Volta_Primeira_Aba Then

            Slider_Menu.SelectedIndex = 0

        End If

        Await Task.Run(
            Sub()

                ' CInt converts the lookup value, and Usar_Ordem is passed straight through to
                ' Acha1.
                If Not _Tela_Pai.Controlador.Acha1(CInt(Valor_Localizar), True, Usar_Ordem) Then

                    Me.Dispatcher.BeginInvoke(New UiCallback(
                        Sub()

                            If Procura_Codigo = 0 Then

                                _Tela_Pai.Controlador.Nova_Linha()

                                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O registro não foi encontrado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, _UC_Geral.Codigo, Nothing, "", TextAlignment.Center, False, True, False)

                            End If

                        End Sub))

                End If

            End Sub)

        ' Queued after the search completes. Focus goes to the first tab's fields, or to the next
        ' element when another tab is open, and then Editar_Terminou is raised.
        Me.Dispatcher.BeginInvoke(New UiCallback(
            Sub()

                If Slider_Menu.SelectedIndex = 0 Then

                    Setar_Foco(Valor_Localizar)

                Else

                    MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                End If

                RaiseEvent Editar_Terminou()

            End Sub))

        ' These run right after the callback is queued, so the flag and the pause can clear before
        ' that callback has run.
        _Editando = False

        DChecker.Pausado = False

    End Sub

#End Region

    ''' <summary>
    ''' These helpers each reload one child list for the current row, keyed by its Ordem.
    ''' </summary>
    Public Sub Busca_Operacoes_Saida()
        _Tela_Pai.Controlador.Controlador_Op_Saidas.Pesquisar(_Tela_Pai.Controlador.Linha.Ordem, False)
    End Sub

    Public Sub Busca_Operacoes_Entrada()
        _Tela_Pai.Controlador.Controlador_Op_Entradas.Pesquisar(_Tela_Pai.Controlador.Linha.Ordem, False)
    End Sub

    Private Sub Busca_Filiais_Permitidas()
        _Tela_Pai.Controlador.Controlador_Filiais_Permitido.Pesquisar(_Tela_Pai.Controlador.Linha.Ordem, False)
    End Sub

    Private Sub Busca_Filiais_Restritas()
        _Tela_Pai.Controlador.Controlador_Filiais_Restrito.Pesquisar(_Tela_Pai.Controlador.Linha.Ordem, False)
    End Sub

    Private Sub Busca_Situacoes_OS()
        _Tela_Pai.Controlador.Controlador_Situacoes_OS.Pesquisar(_Tela_Pai.Controlador.Linha.Ordem, False)
    End Sub

    ''' <summary>
    ''' Passes through to the current row's Senha; it needs _Tela_Pai, so it can only be used after
    ''' Configura.
    ''' </summary>
    Public Property _Senha As String
        Get
            Return _Tela_Pai.Controlador.Linha.Senha
        End Get
        Set(ByVal value As String)
            _Tela_Pai.Controlador.Linha.Senha = value
        End Set
    End Property

    ''' <summary>
    ''' Focuses a field only when the first tab is shown and Ignorar_Foco is False. A positive
    ''' Procura_Codigo focuses and selects Nome. Otherwise the code field gets focus while it is
    ''' editable, else Nome does. For example, Setar_Foco(0) on a new record lands in Código, while
    ''' Editar passes the looked-up value.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        If Ignorar_Foco Then Exit Sub

        If Slider_Menu.SelectedIndex = 0 Then
            _UC_Geral.Focus()
            If Procura_Codigo > 0 Then
                _UC_Geral.Nome.Focus()
                _UC_Geral.Nome.SelectAll()
            Else
                If _UC_Geral.Codigo.IsEnabled Then
                    _UC_Geral.Codigo.Focus()
                Else
                    _UC_Geral.Nome.Focus()
                    _UC_Geral.Nome.SelectAll()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Plays the Desce_Inativo or Sobe_Inativo storyboard from the screen's resources; FindResource
    ''' throws if the key is missing.
    ''' </summary>
    Public Sub Sobe_Desce_Inativo(Optional ByVal Desce As Boolean = False)

        Dim _sb As New Storyboard

        If Desce Then
            _sb = CType(Me.FindResource("Desce_Inativo"), Storyboard)
        Else
            _sb = CType(Me.FindResource("Sobe_Inativo"), Storyboard)
        End If
        _sb.Begin()

    End Sub

    ''' <summary>
    ''' Lowers the superuser panel and records that it is lowered, so the next Sobe_Superusuario
    ''' animates.
    ''' </summary>
    Public Sub Desce_Super()

        Dim _sb As New Storyboard

        _sb = CType(Me.FindResource("Desce_Superusuario"), Storyboard)
        _sb.Begin()
        _Super_Abaixado = True

    End Sub

    ''' <summary>
    ''' Raises the panel only if it is lowered, so repeated calls do not replay the animation.
    ''' </summary>
    Public Sub Sobe_Superusuario()

        If _Super_Abaixado = False Then Exit Sub

        Dim _sb As New Storyboard

        _sb = CType(Me.FindResource("Sobe_Superusuario"), Storyboard)
        _sb.Begin()
        _Super_Abaixado = False

    End Sub

#End Region

    ''' <summary>
    ''' Handles the options menu by the clicked item's tag, upper-cased before matching. Both
    ''' entries require a loaded record, meaning Ordem is not 0. The log panel is kept in a field so
    ''' that the callback passed to Exibir_Tela can focus its close button.
    ''' </summary>
    Private Sub Text_Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)

        Dim Tela_Avisos_Func As Tela_Funcionarios_Avisos

        Dim Tag As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource).ToUpper

        Select Case Tag

            Case "MENU_AVISOS_FUNC"

                If Controlador.Linha.Ordem = 0 Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, _UC_Geral.Codigo, Nothing, "", TextAlignment.Center, False, True, False)

                    Exit Select
                End If

                Tela_Avisos_Func = New Tela_Funcionarios_Avisos(Me)
                Modulo_Animacoes.Exibir_Tela(Tela_Avisos_Func, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case "MENU_LOG_FUNC"

                If Controlador.Linha.Ordem = 0 Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, _UC_Geral.Codigo, Nothing, "", TextAlignment.Center, False, True, False)

                    Exit Select
                End If

                _Tela_Ultimos_Passos_Log = New UC_Funcionarios_Ultimos_Passos_Log(Me)
                Modulo_Animacoes.Exibir_Tela(_Tela_Ultimos_Passos_Log, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() _Tela_Ultimos_Passos_Log.B_Fechar_Ultimos_Passos_Log_Grade.Focus(), Nothing, True, Nothing)

        End Select

    End Sub

    ''' <summary>
    ''' Continues the copy flow after confirmation. Any answer other than 'Não' opens an employee
    ''' search showing three records per page. With the code-range limitation on, the search is
    ''' restricted to codes inside the range, so only such employees can be copied. The selection
    ''' comes back through _Pesquisa_Funcionario_Terminou_Pesquisa.
    ''' </summary>
    Private Sub _Dlg_Copiar_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dlg_Copiar.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then

            Exit Sub

        End If

        _Pesquisa_Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios",
                                                                                                                                               "Busca_Media_Funcionarios",
                                                                                                                                               "Busca_Completa_Funcionarios"},
                                                                                                                                               "", "", "Nome", New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, New Tela_Funcionarios_Busca_Filtro_Simples(), "", "Últimos Acessados", Nothing, True, Nothing, False, , New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        With _Pesquisa_Funcionario.Controlador.Controlador_Filtro

            .Registros_Pagina = 3

        End With

        If Ambiente.Sistema.Habilita_Limitacao_Funcionario_Oticas_Telbelor Then

            With _Pesquisa_Funcionario.Controlador
                ' The filter is inclusive at both ends, matching the range rule applied on save.
                .Pesquisa_Filtro_Obrigatorio = Function(F) F.Codigo >= Ambiente.Oticas_Telbelor_Funciomarios_Faixa.Minima AndAlso F.Codigo <= Ambiente.Oticas_Telbelor_Funciomarios_Faixa.Maxima
            End With

        End If

        _Pesquisa_Funcionario.
            Abrir_Selecao(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, B_Gravar, "", New Thickness(30, 25, 30, 25),
                         B_Gravar, False, True, True, True, True)


    End Sub

    ''' <summary>
    ''' Only a completed search copies, using the selected employee's Codigo as the lookup key.
    ''' </summary>
    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionario.Terminou_Pesquisa

        If Cancelado = False Then

            Copia_Registro_Fucionario(Entidade_Selecionada.Codigo)

        End If

    End Sub

    ''' <summary>
    ''' Copies the chosen employee's data into the current row on a worker thread. Acha1_Pesquisa
    ''' loads the source into Linha_Pesquisa. If the lookup fails, a message is queued to the UI and
    ''' the row is left unchanged.
    ''' </summary>
    Private Async Sub Copia_Registro_Fucionario(ByVal Codigo As Integer)

        Await Task.Run(
            Sub()

                If Not Controlador.Acha1_Pesquisa(Of Funcionarios)(Function(F) F.Codigo = Codigo) Then

                    Me.Dispatcher.BeginInvoke(New UiCallback(
                        Sub()
                            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Não foi possível encontrar o registro do funcionário " & Codigo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Peq_1, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                        End Sub))

                    Exit Sub

                End If

                ' Identity, password and the listed related-record properties keep the current
                ' row's values.
                Dim Propriedades_Ignoradas As New List(Of String)({"Ordem", "Nome", "Apelido", "Codigo", "Senha", "NPaises1", "NCidades1", "NConfiguracoes_Email1", "NPaises", "NCidades", "NConfiguracoes_Email", "NFuncionarios2", "Ordem_Cli_For", "Ordem_Fornecedor"})

                ' Also skips every property whose type has a Count property, that is, collections,
                ' so child lists are not copied.
                Propriedades_Ignoradas.AddRange(Controlador.Linha_Pesquisa.GetType().GetProperties().Where(Function(P) P.PropertyType.GetProperty("Count") IsNot Nothing).Select(Function(P) P.Name).ToList())

                JaltaRio_Funcoes.Objetos.Transfere_Dados(Of Object, Funcionarios)(Controlador.Linha_Pesquisa, Controlador.Linha, Propriedades_Ignoradas.ToArray(), Nothing, False)

                ' Called after the transfer, so it sees the copied values.
                Controlador.Envia_Propriedade_Detalhes()

            End Sub)

    End Sub

    ''' <summary>
    ''' Detaches a list's binding and remembers its path. The first time an element is passed, it
    ''' must already be bound on that property, because the path is read from GetBindingExpression.
    ''' Binding to an empty path then replaces the original binding.
    ''' </summary>
    Private Sub Remove_Binding(ByVal Objeto As FrameworkElement, ByVal Propriedade As DependencyProperty)

        If Not _Dicionario_Bindings.ContainsKey(Objeto) Then
            _Dicionario_Bindings.Add(Objeto, Objeto.GetBindingExpression(Propriedade).ParentBinding.Path.Path)
        End If
        Objeto.SetBinding(Propriedade, "")

    End Sub

    ''' <summary>
    ''' Restores the path saved by Remove_Binding; the dictionary lookup throws if the element was
    ''' never passed to Remove_Binding.
    ''' </summary>
    Private Sub Retorna_Binding(ByVal Objeto As FrameworkElement, ByVal Propriedade As DependencyProperty)

        Objeto.SetBinding(Propriedade, _Dicionario_Bindings(Objeto))

    End Sub

    ''' <summary>
    ''' Detaches the eight child-list bindings; Habilita_Listas_Funcionarios reverses exactly this
    ''' set.
    ''' </summary>
    Private Sub Desabilita_Listas_Funcionarios()

        Remove_Binding(_UC_Tabelas.Lista_Tabelas_Bloqueadas, ListBox.ItemsSourceProperty)
        Remove_Binding(_UC_Caixas_Padrao.Lista_Caixa_Padrao, ListBox.ItemsSourceProperty)
        Remove_Binding(_UC_Operacoes.Lista_Entradas, ListBox.ItemsSourceProperty)
        Remove_Binding(_UC_Operacoes.Lista_Saidas, ListBox.ItemsSourceProperty)

        Remove_Binding(_UC_Filiais.Lista_Permitido, ListBox.ItemsSourceProperty)
        Remove_Binding(_UC_Filiais.Lista_Restrito, ListBox.ItemsSourceProperty)

        Remove_Binding(_UC_Situacoes_OS.Lista_Entradas, ListBox.ItemsSourceProperty)
        Remove_Binding(_UC_Historico.Lista_Historico, ListBox.ItemsSourceProperty)

    End Sub

    ''' <summary>
    ''' Reattaches the same eight bindings, so it depends on Desabilita_Listas_Funcionarios having
    ''' stored their paths.
    ''' </summary>
    Private Sub Habilita_Listas_Funcionarios()

        Retorna_Binding(_UC_Tabelas.Lista_Tabelas_Bloqueadas, ListBox.ItemsSourceProperty)
        Retorna_Binding(_UC_Caixas_Padrao.Lista_Caixa_Padrao, ListBox.ItemsSourceProperty)
        Retorna_Binding(_UC_Operacoes.Lista_Entradas, ListBox.ItemsSourceProperty)
        Retorna_Binding(_UC_Operacoes.Lista_Saidas, ListBox.ItemsSourceProperty)

        Retorna_Binding(_UC_Filiais.Lista_Permitido, ListBox.ItemsSourceProperty)
        Retorna_Binding(_UC_Filiais.Lista_Restrito, ListBox.ItemsSourceProperty)

        Retorna_Binding(_UC_Situacoes_OS.Lista_Entradas, ListBox.ItemsSourceProperty)
        Retorna_Binding(_UC_Historico.Lista_Historico, ListBox.ItemsSourceProperty)

    End Sub

    ''' <summary>
    ''' Moves keyboard focus to the next element inside the given tab control.
    ''' </summary>
    Private Async Function Carregar_Conteudo_Abas(ByVal UserControl As UserControl, Optional ByVal Exibir_Espera_Circular As Boolean = True) As Task

        With UserControl

            .MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))

        End With

    End Function

    ''' <summary>
    ''' Writes an application log entry tagged with this screen, the current row's Ordem and Nome,
    ''' and the current branch's Ordem, at the low level.
    ''' </summary>
    Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)

        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Shop_Controle, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Baixo, Descricao, Controlador.Linha.Ordem, 0, Controlador.Linha.Nome, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

#End Region

End Class
