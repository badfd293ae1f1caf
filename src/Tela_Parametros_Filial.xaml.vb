' Edits the parameters of an existing branch row (Filiais) inside a screen hosted by a
' Tela_Busca_Simples parent, which owns the Classe_Filial controller whose Linha every tab binds
' to. Configura must run before the screen loads: it takes the controller from the parent, fetches
' each tab's user control from Slider_Menu, gives most of them a back reference and creates the
' DirtyChecker over Grid_Host; Loaded then starts that checker and records the original menu
' background image. Saving runs through B_Gravar's Valida_Gravacao, which reads which tracked
' properties changed, persists the row and two child lists, restarts the checker and writes log
' entries. Voltar, closing, moving in Busca_Lateral and, when asked, Novo first ask the
' DirtyChecker to confirm discarding unsaved edits.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Classes
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports JaltaRio_Funcoes.Mensagens
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports JaltaRioControls.Util

Public Class Tela_Parametros_Filial
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Watches the controls under Grid_Host, which Configura assigns. Its DirtyChanged event drives
    ''' B_Gravar's enabled state. Start is called on first load, after each successful save and
    ''' after a blank Novo, so those are the points from which edits are tracked.
    ''' </summary>
    Dim WithEvents _DChecker As DirtyChecker
    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    Private _UC_Geral As UC_Parametros_Filial_Geral
    Private _UC_Adicionais As UC_Parametros_Filial_Adicionais
    Private _UC_Relatorios As UC_Parametros_Filial_Personalizar
    Private _UC_Feriados As UC_Parametros_Filial_Feriados
    Private _UC_Configuracoes As UC_Parametros_Filial_Fiscais
    Private _UC_Financeiro As UC_Parametros_Filial_Financeiro
    Private _UC_Layout As UC_Parametros_Filial_Impressoes
    Private _UC_Contadores As UC_Parametros_Filial_Contadores
    Private _UC_Parametros_Filial_Movimentos As UC_Parametros_Filial_Movimentos
    Private _UC_Certificados As UC_Parametros_Filial_Certificados
    Private _UC_Contabilista As UC_Parametros_Filial_Contabilista
    Private _UC_NFe As UC_Parametros_Filial_NFe
    ''' <summary>
    ''' Declared WithEvents so the screen can handle events from these search helpers. The plain
    ''' city search feeds the branch address and the Contabilista one feeds the accountant's city
    ''' fields.
    ''' </summary>
    Private WithEvents _Espera_Pesquisa As Espera_Circular
    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)
    Private WithEvents _Busca_Cidades_Contabilista As Tela_Busca_Basicos(Of Cidades, Cidades)
    ''' <summary>
    ''' Parent search screen. It supplies the controller in Configura and performs Remove_Tela and
    ''' Exibe_Tela_Edicao for this screen.
    ''' </summary>
    Private _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Filiais, Filiais, Classe_Filial, Tela_Parametros_Filial)
    Private _Controlador As Classe_Filial
    ''' <summary>
    ''' True only while Novo is resetting the screen, from its start until just before it returns
    ''' True.
    ''' </summary>
    Private _Carregando As Boolean
    ''' <summary>
    ''' Copy of Linha.Imagem_Fundo_Menu, taken on the first Loaded and again after each successful
    ''' save.
    ''' </summary>
    Private _Imagem_Fundo_Original As String

    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            ' Fixed value used both to open the F1 help and as the source screen in every
            ' Grava_Log entry.
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Parametros_Filial
        End Get
    End Property
    Public Property Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Filiais, Filiais, Classe_Filial, Tela_Parametros_Filial)
        Get
            Return _Tela_Busca
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Filiais, Filiais, Classe_Filial, Tela_Parametros_Filial))
            _Tela_Busca = value
        End Set
    End Property
    Public Property Controlador As Classe_Filial
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Filial)
            _Controlador = value
        End Set
    End Property
    Public Property Carregando As Boolean
        Get
            Return _Carregando
        End Get
        Set(value As Boolean)
            _Carregando = value
        End Set
    End Property

    Public ReadOnly Property UC_Adicionais As UC_Parametros_Filial_Adicionais
        Get
            Return _UC_Adicionais
        End Get
    End Property
    Public ReadOnly Property UC_Geral As UC_Parametros_Filial_Geral
        Get
            Return _UC_Geral
        End Get
    End Property
    Public ReadOnly Property UC_Contabilista As UC_Parametros_Filial_Contabilista
        Get
            Return _UC_Contabilista
        End Get
    End Property
    Public ReadOnly Property UC_Relatorios As UC_Parametros_Filial_Personalizar
        Get
            Return _UC_Relatorios
        End Get
    End Property
    Public ReadOnly Property UC_Feriados As UC_Parametros_Filial_Feriados
        Get
            Return _UC_Feriados
        End Get
    End Property
    Public ReadOnly Property UC_Fiscal As UC_Parametros_Filial_Fiscais
        Get
            Return _UC_Configuracoes
        End Get
    End Property
    Public ReadOnly Property UC_Certificados As UC_Parametros_Filial_Certificados
        Get
            Return _UC_Certificados
        End Get
    End Property
    Public ReadOnly Property UC_NFe As UC_Parametros_Filial_NFe
        Get
            Return _UC_NFe
        End Get
    End Property

    Public Property Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)
        Get
            Return _Busca_Cidades
        End Get
        Set(value As Tela_Busca_Basicos(Of Cidades, Cidades))
            _Busca_Cidades = value
        End Set
    End Property
    Public Property Busca_Cidades_Contabilista As Tela_Busca_Basicos(Of Cidades, Cidades)
        Get
            Return _Busca_Cidades_Contabilista
        End Get
        Set(value As Tela_Busca_Basicos(Of Cidades, Cidades))
            _Busca_Cidades_Contabilista = value
        End Set
    End Property

    Public Property Imagem_Fundo_Original As String
        Get
            Return _Imagem_Fundo_Original
        End Get
        Set(value As String)
            _Imagem_Fundo_Original = value
        End Set
    End Property

    ''' <summary>
    ''' Only builds the XAML. Tabs, controller and DirtyChecker stay Nothing until Configura runs.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Wires the screen to its parent. The order matters: the controller must be known before the
    ''' IBGE indicators get their data contexts, and DataContext is assigned last.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        Me.Tela_Busca = Tela_Pai
        Tela_Pai = Me.Tela_Busca
        Me._Controlador = Me.Tela_Busca.Controlador
        ' Each tab's user control is fetched from Slider_Menu by its type and kept in a field, so
        ' later code reaches tab fields (Codigo, Nome, CNPJ and so on) directly.
        Me._UC_Geral = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Geral)
        Me._UC_Geral.Tela_Pai = Me
        ' The IBGE indicator on the general tab binds to the controller's city controller for the
        ' branch address, not to the screen's DataContext.
        Me._UC_Geral.IBGE_OK.DataContext = _Controlador.Controlador_Cidade_Geral
        Me._UC_Relatorios = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Personalizar)
        Me._UC_Relatorios.Tela_Pai = Me
        Me._UC_Configuracoes = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Fiscais)
        Me._UC_Configuracoes.Tela_Pai = Me

        Me._UC_Parametros_Filial_Movimentos = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Movimentos)
        Me._UC_Parametros_Filial_Movimentos.Tela_Pai = Me
        Me._UC_Adicionais = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Adicionais)

        Me._UC_Financeiro = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Financeiro)
        Me._UC_Financeiro.Tela_Pai = Me
        Me._UC_Layout = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Impressoes)
        Me._UC_Layout.Tela_Pai = Me
        Me._UC_Feriados = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Feriados)
        Me._UC_Feriados.Tela_Pai = Me
        Me._UC_Certificados = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Certificados)
        Me._UC_Certificados.Tela_Pai = Me
        Me._UC_Contabilista = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_Contabilista)
        Me._UC_Contabilista.Tela_Pai = Me
        ' The accountant tab's IBGE indicator binds to a separate city controller, so the two
        ' addresses show their IBGE state independently.
        Me._UC_Contabilista.IBGE_OK.DataContext = _Controlador.Controlador_Cidade_Contabilista
        Me._UC_NFe = Me.Slider_Menu.Retorna_UserControl(Of UC_Parametros_Filial_NFe)
        ' Created only after all tabs exist. Loaded later calls Start on it, so Configura has to
        ' be called before the screen is loaded.
        Me._DChecker = New DirtyChecker
        Me._DChecker.Container = Me.Grid_Host

        ' Bindings in the tabs resolve against the controller from here on, with Linha as the
        ' edited row.
        Me.DataContext = Me.Tela_Busca.Controlador
    End Sub

    ''' <summary>
    ''' Only the first selected city is used; an empty list would make First throw. Name and UF go
    ''' to the accountant fields, and the accountant tab then re-checks the IBGE code. Unlike the
    ''' address handler below, no city Ordem is copied.
    ''' </summary>
    Private Sub _Busca_Cidades_Contabilista_Selecionou_Entidade(Entidades_Selecionada As List(Of Cidades)) Handles _Busca_Cidades_Contabilista.Selecionou_Entidade

        Me.Controlador.Linha.Contabilista_Cidade = Entidades_Selecionada.First.Cidade
        Me.Controlador.Linha.Contabilista_UF = Entidades_Selecionada.First.UF
        Me.UC_Contabilista.VerificarCodigoIBGE()

    End Sub

    ''' <summary>
    ''' Copies the first selected city's Ordem, name and UF into the branch address, then has the
    ''' general tab re-check the IBGE code.
    ''' </summary>
    Private Sub _Busca_Cidades_Selecionou_Cidade(Cidade_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        Me.Controlador.Linha.Ordem_Cidade = Cidade_Selecionada.First.Ordem
        Me.Controlador.Linha.Cidade = Cidade_Selecionada.First.Cidade
        Me.Controlador.Linha.UF = Cidade_Selecionada.First.UF
        Me.UC_Geral.VerificarCodigoIBGE()
    End Sub

    ''' <summary>
    ''' Two guards in turn. The DirtyChecker confirms first. A changed photo is then checked
    ''' separately on the controller. For example, if only the photo changed, the checker lets the
    ''' call through, the Sim/Não dialog opens, and the handler returns at once.
    ''' </summary>
    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        If Me.Controlador.Mudou_Foto Then
            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si,
                                        "Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?",
                                        {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                        False, "Não", Tamanhos_Dialogo_Modal.Medio,
                                        Nothing, Nothing, False, "", True, False)
            ' The dialog does not block. The decision arrives later in AoConfirmarSaida, which is
            ' where the screen is removed if the user agrees.
            AddHandler Dialogo.Dialogo_Concluido, AddressOf AoConfirmarSaida
            Exit Sub
        End If
        Me.Tela_Busca.Remove_Tela()
    End Sub

    ''' <summary>
    ''' Focus always returns to B_Voltar. "Não" keeps the screen open. Otherwise the screen is
    ''' disabled before removal so no further input reaches it.
    ''' </summary>
    Private Sub AoConfirmarSaida(Dialogo As Dialogo, ev As Dialogo_Concluido_EventArgs)
        Me.B_Voltar.Focus()

        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Me.IsEnabled = False
        Me.Tela_Busca.Remove_Tela()
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' A changed photo follows the same path as the Voltar button, which also consults the
        ' DirtyChecker state.
        If Me.Controlador.Mudou_Foto Then
            ' The close is cancelled here and handed to the Voltar path, which removes the screen
            ' itself if the user confirms.
            e.Cancelar = True
            Me.B_Voltar_Click()
            Exit Sub
        End If
        ' With no photo change, closing proceeds only when the DirtyChecker reports a clean state
        ' or the user accepts losing the edits.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub

    Public Sub B_Novo_Click() Handles B_Novo.Click
        ' Passes True for Verificar_DChecker, so unsaved edits are confirmed before the form is
        ' reset.
        Me.Novo(True, 0, False)
    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro to True tells B_Gravar that the save did not succeed. Every Catch
    ''' below and every refusal branch sets it. Error messages from a previous attempt are cleared
    ''' first.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim DialogoAtual As Dialogo
        Dim Novo_Registro As Boolean

        Funcoes.Limpa_Mensagens_Erro(Me)

        ' Checks permission before touching any data: Incluir when Ordem is 0 (a row never
        ' stored), Alterar otherwise. A denial marks the error and stops.
        If Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Parametros_Filial", If(Me.Tela_Busca.Controlador.Linha.Ordem = 0, Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), Me.B_Gravar, "", True) = False Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Dim ControleFoco As Control = Me.B_Gravar
        Dim ControleAba As UserControl = Me.UC_Geral

        DialogoAtual = Nothing
        ' ControleFoco stays B_Novo unless a Catch below maps the failing field to a specific
        ' control.
        ControleFoco = Me.B_Novo

        Try
            ' Ordem 0 means the row was never stored. This screen refuses to create branches: it
            ' reports an error and points to the new-branch wizard.
            If Me.Tela_Busca.Controlador.Linha.Ordem = 0 Then
                Novo_Registro = True
                e.Ocorreu_Erro = True
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Não é possível gravar uma nova filial através desta tela. Novas filiais devem ser criadas através do Assistente para Nova Filial.",
                               Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
            Else

                ' Makes the tracker compare current values with the originals, so the IsModified
                ' reads below include edits made through the bindings.
                Me.Controlador.Contexto_Linha.ChangeTracker.DetectChanges()

                ' These flags must be read before Gravar_Linha persists the row, because the log
                ' entries written after the save depend on the pre-save state.
                Dim Mudou_Inativo As Boolean
                Dim Mudou_Bloqueado As Boolean
                Dim Mudou_Utiliza_Fiscais As Boolean
                Dim Mudou_Liberacao_Data As Boolean
                Dim Mudou_Avisar_Saidas_Abertas As Boolean
                Dim Mudou_verificar_conexao_internet As Boolean
                Dim Mudou_Nao_Grava_Log_Uso As Boolean
                Dim Mudou_Grava_Log_Uso As Boolean
                Dim Mudou_Grava_Log_Detalhado As Boolean
                Dim Mudou_Somente_Dias_Abertos As Boolean
                Dim Mudou_Data_Servidor As Boolean
                Dim Mudou_Custo_Medio_Estoque_Todas_Filiais As Boolean
                Dim Mudou_Cidade_SetaBaixo As Boolean

                Dim Mudou_Ordem_Custo As Boolean
                Dim Mudou_Ordem_Custo_Medio As Boolean

                Dim Mudou_Carencia As Boolean
                Dim Mudou_Juros As Boolean
                Dim Mudou_Multa As Boolean
                Dim Mudou_Desconto As Boolean
                Dim Mudou_Credito_Cliente As Boolean
                Dim Mudou_Gerar_Conta_Saidas As Boolean
                Dim Mudou_Dias_Cheque As Boolean

                ' Per-option detail is gathered only when the logged-in branch (Filial_Atual, not
                ' necessarily the row being edited) has detailed logging on. Otherwise every flag
                ' stays False and only the general entries are written.
                If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then
                    'Atenção!!! O GetModifiedProperties das linha não está funcionando. Por isso o IsModified
                    Dim Mudou_Linha = From Linha_Original In Me.Controlador.Contexto_Linha.ChangeTracker.Entries
                                      Where Linha_Original.Entity.Equals(Me.Controlador.Linha)

                    Dim Linha_Mudou = Mudou_Linha.FirstOrDefault

                    ' If the edited row is not among the tracked entries, all flags remain False
                    ' and no option-specific entry is logged.
                    If Linha_Mudou IsNot Nothing Then
                        Mudou_Inativo = Linha_Mudou.Property("Inativo").IsModified
                        Mudou_Bloqueado = Linha_Mudou.Property("Bloqueado").IsModified
                        Mudou_Utiliza_Fiscais = Linha_Mudou.Property("Utilizo_Modulos_Fiscais").IsModified
                        Mudou_Liberacao_Data = Linha_Mudou.Property("Exibe_Liberacao_Data_Anterior").IsModified
                        Mudou_Avisar_Saidas_Abertas = Linha_Mudou.Property("Nao_Avisar_Saidas_Abertas_Ao_Sair").IsModified
                        Mudou_verificar_conexao_internet = Linha_Mudou.Property("Verificar_Conexao_Internet").IsModified
                        Mudou_Nao_Grava_Log_Uso = Linha_Mudou.Property("Nao_Gravar_Log").IsModified
                        Mudou_Grava_Log_Uso = Linha_Mudou.Property("Gravar_Log").IsModified
                        Mudou_Grava_Log_Detalhado = Linha_Mudou.Property("Gravar_Log_Mais_Detalhado").IsModified
                        Mudou_Somente_Dias_Abertos = Linha_Mudou.Property("Somente_Dias_Abertos").IsModified
                        Mudou_Data_Servidor = Linha_Mudou.Property("Apenas_Permite_Entrar_Data_Servidor").IsModified
                        Mudou_Custo_Medio_Estoque_Todas_Filiais = Linha_Mudou.Property("Gravar_Custo_Medio_Estoque_Todas_Filiais").IsModified
                        Mudou_Cidade_SetaBaixo = Linha_Mudou.Property("Busca_Cidade_SetaBaixo").IsModified

                        Mudou_Ordem_Custo = Linha_Mudou.Property("Ordem_Custo").IsModified
                        Mudou_Ordem_Custo_Medio = Linha_Mudou.Property("Ordem_Custo_Medio").IsModified

                        Mudou_Carencia = Linha_Mudou.Property("Financeiro_Carencia").IsModified
                        Mudou_Juros = Linha_Mudou.Property("Financeiro_Juros").IsModified
                        Mudou_Multa = Linha_Mudou.Property("Financeiro_Multa").IsModified
                        Mudou_Desconto = Linha_Mudou.Property("Financeiro_Desconto").IsModified
                        Mudou_Credito_Cliente = Linha_Mudou.Property("Financeiro_Credito_Cliente").IsModified
                        Mudou_Gerar_Conta_Saidas = Linha_Mudou.Property("Financeiro_Nao_Gerar_Conta_Saidas").IsModified
                        Mudou_Dias_Cheque = Linha_Mudou.Property("Financeiro_Qtde_Dias_Cheque").IsModified
                    End If
                End If

                ' A second, unconditional lookup of the same entry. Changes to fiscal-module use
                ' and to CRT are therefore logged whatever the detail-logging setting.
                Dim Mudou_Utilizo_Sistema_Fiscais = From Linha_Original In Me.Controlador.Contexto_Linha.ChangeTracker.Entries
                                                    Where Linha_Original.Entity.Equals(Me.Controlador.Linha)
                Dim Utilizo_Sistema_Fiscais_Mudou = Mudou_Utilizo_Sistema_Fiscais.FirstOrDefault

                Dim Mudou_Utilizo_Sistema_Fiscais2 As Boolean
                Dim Mudou_CRT As Boolean
                If Utilizo_Sistema_Fiscais_Mudou IsNot Nothing Then
                    Mudou_Utilizo_Sistema_Fiscais2 = Utilizo_Sistema_Fiscais_Mudou.Property("Utilizo_Modulos_Fiscais").IsModified
                    Mudou_CRT = Utilizo_Sistema_Fiscais_Mudou.Property("CRT").IsModified
                End If

                ' Persists the branch row. An exception from this call skips the child-list saves,
                ' the checker restart and all logging, and lands in the Catch clauses below.
                Me.Tela_Busca.Controlador.Gravar_Linha(True)

                'UC_IE_Substituto
                If Me.Tela_Busca.Controlador.Controlador_IE_Substituto IsNot Nothing Then
                    ' Entries the IE substitute list context tracks as Added are reset to
                    ' Unchanged before Gravar_Lista, so that call sees no pending insert for them.
                    For Each Campo In Me.Tela_Busca.Controlador.Controlador_IE_Substituto.Contexto_Lista.ChangeTracker.Entries
                        If Campo.State = EntityState.Added Then
                            Campo.State = EntityState.Unchanged
                        End If
                    Next

                    Me.Tela_Busca.Controlador.Controlador_IE_Substituto.Gravar_Lista()
                End If

                'UC_Feriados
                If Me.Tela_Busca.Controlador.Controlador_Feriados IsNot Nothing Then
                    ' The holiday list context gets the same treatment as the IE substitute list:
                    ' Added entries become Unchanged before Gravar_Lista runs.
                    For Each Campo In Me.Tela_Busca.Controlador.Controlador_Feriados.Contexto_Lista.ChangeTracker.Entries
                        If Campo.State = EntityState.Added Then
                            Campo.State = EntityState.Unchanged
                        End If
                    Next

                    Me.Tela_Busca.Controlador.Controlador_Feriados.Gravar_Lista()
                End If

                ' After a successful save, the stored background image becomes the new reference
                ' value.
                _Imagem_Fundo_Original = Me.Controlador.Linha.Imagem_Fundo_Menu

                ' Restarts tracking from the saved values. B_Gravar's enabled state then follows
                ' the DirtyChanged handler.
                Me._DChecker.Start()

                ' Enables the tabs again. A blank Novo leaves them toggled off with only Geral
                ' available.
                Me.Slider_Menu.Habilita_Desabilita_Items(True, Nothing)

                Me.B_Novo.Focus()

                ' Informational notice about settings that apply only after a restart. When it
                ' closes, focus moves to the next element of the screen.
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Algumas alterações somente terão efeito após fechar e abrir o Shop Control novamente.",
                               Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                               Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)),
                               "", TextAlignment.Center, False, True, False)

                ' Summary appended to the edit log. For example, code 3 named "Centro" gives ".
                ' Código: 3 - Nome: Centro".
                Dim DadosLog = ". Código: " & Me.Controlador.Linha.Codigo & " - Nome: " & Me.Controlador.Linha.Nome
                ' Novo_Registro is only set True in the Ordem = 0 branch above, so within this
                ' branch the Gravacao_Edicao path runs.
                If Novo_Registro Then
                    Grava_Log(DadosLog, Tipo_Log.Alteracao)
                Else
                    Grava_Log(DadosLog, Tipo_Log.Gravacao_Edicao)
                    ' Boolean options are logged as "Sim" or "Não" through IIf. For example,
                    ' Inativo True gives "Alterou opção 'Inativa'. Valor: Sim".
                    If Mudou_Inativo Then Grava_Log("Alterou opção 'Inativa'. Valor: " & IIf(Me.Controlador.Linha.Inativo, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Bloqueado Then Grava_Log("Alterou opção 'Bloqueada'. Valor: " & IIf(Me.Controlador.Linha.Bloqueado, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Utiliza_Fiscais Then Grava_Log("Alterou opção 'Utilizo NFe, GeraArq, Sped Fiscal ou Sped Contribuições'. Valor: " & IIf(Me.Controlador.Linha.Utilizo_Modulos_Fiscais, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Liberacao_Data Then Grava_Log("Alterou opção 'Exige liberação ao entrar com data anterior à última movimentação'. Valor: " & IIf(Me.Controlador.Linha.Exibe_Liberacao_Data_Anterior, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Avisar_Saidas_Abertas Then Grava_Log("Alterou opção 'Ao sair do sistema não avisar se existem saídas em aberto'. Valor: " & IIf(Me.Controlador.Linha.Nao_Avisar_Saidas_Abertas_Ao_Sair, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_verificar_conexao_internet Then Grava_Log("Alterou opção 'Verificar conexão ao utilizar dados (rodando via internet)'. Valor: " & IIf(Me.Controlador.Linha.Verificar_Conexao_Internet, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Nao_Grava_Log_Uso Then Grava_Log("Alterou opção 'Nao Gravar log detalhado do uso do sistema'. Valor: " & IIf(Me.Controlador.Linha.Nao_Gravar_Log, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Grava_Log_Uso Then Grava_Log("Alterou opção 'Gravar log detalhado do uso do sistema'. Valor: " & IIf(Me.Controlador.Linha.Gravar_Log, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Grava_Log_Detalhado Then Grava_Log("Alterou opção 'Gravar log mais detalhado do uso do sistema'. Valor: " & IIf(Me.Controlador.Linha.Gravar_Log_Mais_Detalhado, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Somente_Dias_Abertos Then Grava_Log("Alterou opção 'Utilizar o sistema somente nos dias abertos'. Valor: " & IIf(Me.Controlador.Linha.Somente_Dias_Abertos, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Data_Servidor Then Grava_Log("Alterou opção 'Apenas permite entrar no sistema com a data do servidor'. Valor: " & IIf(Me.Controlador.Linha.Apenas_Permite_Entrar_Data_Servidor, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Custo_Medio_Estoque_Todas_Filiais Then Grava_Log("Alterou opção 'Ao gravar o custo médio calcular usando o estoque de todas as filiais'. Valor: " & IIf(Me.Controlador.Linha.Gravar_Custo_Medio_Estoque_Todas_Filiais, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Cidade_SetaBaixo Then Grava_Log("Alterou opção 'Fazer busca de cidades através do SetaBaixo'. Valor: " & IIf(Me.Controlador.Linha.Busca_Cidade_SetaBaixo, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)

                    ' Numeric settings are concatenated directly. For example, Ordem_Custo 2 gives
                    ' "Alterou 'Custo'. Ordem: 2".
                    If Mudou_Ordem_Custo Then Grava_Log("Alterou 'Custo'. Ordem: " & Me.Controlador.Linha.Ordem_Custo, Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Ordem_Custo_Medio Then Grava_Log("Alterou 'Custo Médio'. Ordem: " & Me.Controlador.Linha.Ordem_Custo_Medio, Tipo_Log.Gravacao_ModuloFiscal)

                    If Mudou_Carencia Then Grava_Log("Alterou 'Carência (dias)'. Valor: " & Me.Controlador.Linha.Financeiro_Carencia, Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Juros Then Grava_Log("Alterou 'Juros (% diário)'. Valor: " & Me.Controlador.Linha.Financeiro_Juros, Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Multa Then Grava_Log("Alterou 'Multa (%)'. Valor: " & Me.Controlador.Linha.Financeiro_Multa, Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Desconto Then Grava_Log("Alterou 'Desconto (% diário)'. Valor: " & Me.Controlador.Linha.Financeiro_Desconto, Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Credito_Cliente Then Grava_Log("Alterou 'A empresa trabalha com crédito do cliente'. Valor: " & IIf(Me.Controlador.Linha.Financeiro_Credito_Cliente, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Gerar_Conta_Saidas Then Grava_Log("Alterou 'Não gerar conta recebida para recebimentos à vista nas Saídas'. Valor: " & IIf(Me.Controlador.Linha.Financeiro_Nao_Gerar_Conta_Saidas, "Sim", "Não"), Tipo_Log.Gravacao_ModuloFiscal)
                    If Mudou_Dias_Cheque Then Grava_Log("Alterou 'Quantidade de dias que considera o cheque repassado como quitado (para o limite de crédito)'. Valor: " & Me.Controlador.Linha.Financeiro_Qtde_Dias_Cheque, Tipo_Log.Gravacao_ModuloFiscal)
                End If


                ' A second log channel through Log.Escrever under the EMPRESA module, written
                ' regardless of the detailed-log setting.
                Dim texto_Log As String = ""

                If Mudou_Utilizo_Sistema_Fiscais2 Then
                    ' The boolean is concatenated through its string conversion, so the text ends
                    ' with the value's True/False form followed by the branch code.
                    texto_Log = "Alterou opção Utilizo o sistema para operações fiscais para" & Me.Controlador.Linha.Utilizo_Modulos_Fiscais & " na Filial Código " & Me.Controlador.Linha.Codigo
                    S9_Classe_Dados.Util.Log.Log.Escrever(Modulo.EMPRESA, Telas.EMPRESA_FILIAL, Acao_BASICO.GRAVAR, texto_Log)
                End If
                If Mudou_CRT Then
                    texto_Log = "Alterou Tipo Regime Tributário para " & Me.Controlador.Linha.CRT & " na Filial Código " & Me.Controlador.Linha.Codigo
                    S9_Classe_Dados.Util.Log.Log.Escrever(Modulo.EMPRESA, Telas.EMPRESA_FILIAL, Acao_BASICO.GRAVAR, texto_Log)
                End If
                ' One general edit entry for the branch code is written on every successful save.
                texto_Log = "Alterou a Filial - Código " & Me.Controlador.Linha.Codigo
                S9_Classe_Dados.Util.Log.Log.Escrever(Modulo.EMPRESA, Telas.EMPRESA_FILIAL, Acao_INTERMEDIARIO.GRAVAR_EDICAO, texto_Log)
            End If
        Catch exC As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim Aba As JaltaRioControls.JaltaRioSliderItem

            e.Ocorreu_Erro = True


            Aba = Me.Aba_Geral

            Select Case exC.Nome_Campo
                Case "Código"
                    ControleFoco = Me.UC_Geral.Codigo
                    Me.UC_Geral.Codigo.Mensagem_Erro = exC.Message
                Case "Nome"
                    ControleFoco = Me.UC_Geral.Nome
                    Me.UC_Geral.Nome.Mensagem_Erro = exC.Message
                Case "Razão Social"
                    ControleFoco = Me.UC_Geral.Razao_Social
                    Me.UC_Geral.Razao_Social.Mensagem_Erro = exC.Message
                Case "Telefone"
                    ControleFoco = Me.UC_Geral.Telefone
                    Me.UC_Geral.Telefone.Mensagem_Erro = exC.Message
                Case "CEP"
                    ControleFoco = Me.UC_Geral.CEP
                    Me.UC_Geral.CEP.Mensagem_Erro = exC.Message
                Case "Endereço"
                    ControleFoco = Me.UC_Geral.Endereco
                    Me.UC_Geral.Endereco.Mensagem_Erro = exC.Message
                Case "Número"
                    ControleFoco = Me.UC_Geral.Numero
                    Me.UC_Geral.Numero.Mensagem_Erro = exC.Message
                Case "Bairro"
                    ControleFoco = Me.UC_Geral.Bairro
                    Me.UC_Geral.Bairro.Mensagem_Erro = exC.Message
                Case "Cidade"
                    ControleFoco = Me.UC_Geral.Cidade
                    Me.UC_Geral.Cidade.Mensagem_Erro = exC.Message
                Case "Estado"
                    ControleFoco = Me.UC_Geral.Combobox_Estados
                    Me.UC_Geral.Combobox_Estados.Mensagem_Erro = exC.Message
                Case "CNPJ"
                    ControleFoco = Me.UC_Geral.CNPJ
                    Me.UC_Geral.CNPJ.Mensagem_Erro = exC.Message
                Case "Insc. Estadual"
                    ControleFoco = Me.UC_Geral.Inscr_Estadual
                    Me.UC_Geral.Inscr_Estadual.Mensagem_Erro = exC.Message

                Case "Senha para Acesso Web"
                    ControleFoco = Me._UC_Adicionais.Senha_WEB
                    Me._UC_Adicionais.Senha_WEB.Mensagem_Erro = exC.Message
                    Aba = Me.Aba_Adicionais
                Case "Valor"
                    ControleFoco = Me._UC_Configuracoes.CPF_Pre_Venda_Valor
                    Me._UC_Configuracoes.CPF_Pre_Venda_Valor.Mensagem_Erro = exC.Message
                    Aba = Me.Aba_Fiscais
                Case "Funcionário Responsável Compra"
                    ControleFoco = Me._UC_Parametros_Filial_Movimentos.Funcionario
                    Me._UC_Parametros_Filial_Movimentos.Funcionario.Mensagem_Erro = exC.Message
                    Aba = Me.Aba_Movimento
            End Select


            ' ControleFoco is passed to the dialog. Once the dialog completes, the slider switches
            ' to the tab holding the marked field.
            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si,
                                       "Atenção", exC.Message,
                                       Nothing, Nothing, False, "",
                                       Tamanhos_Dialogo_Modal.Medio,
                                       Nothing, ControleFoco, False, "", True, False)
            AddHandler Dialogo.Dialogo_Concluido, Sub(d, Argumentos)
                                                      Me.Slider_Menu.SelectedItem = Aba
                                                  End Sub
        Catch exC As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Dim Aba As JaltaRioControls.JaltaRioSliderItem

            e.Ocorreu_Erro = True

            Aba = Me.Aba_Geral

            Select Case exC.Nome_Campo
                Case "CNPJ"
                    ControleFoco = Me.UC_Geral.CNPJ
                    Me.UC_Geral.CNPJ.Mensagem_Erro = exC.Message
            End Select

            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si,
                                       "Atenção", exC.Message,
                                       Nothing, Nothing, False, "",
                                       Tamanhos_Dialogo_Modal.Medio,
                                       Nothing, ControleFoco, False, "", True, False)
            AddHandler Dialogo.Dialogo_Concluido, Sub(d, Argumentos)
                                                      Me.Slider_Menu.SelectedItem = Aba
                                                  End Sub
        Catch exC As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            e.Ocorreu_Erro = True
            Me._UC_Geral.Codigo.Mensagem_Erro = exC.Frase_Geral_Codigo
            DialogoAtual = New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si,
                                        "Atenção", exC.Frase_Geral_Codigo,
                                        Nothing, Nothing, False, "",
                                        Tamanhos_Dialogo_Modal.Medio,
                                        Nothing, Me._UC_Geral.Codigo, False, "", True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dim Dialogo_Erro As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si,
                                       "Erro", ex.Message,
                                       Nothing, Nothing, False, "",
                                       Tamanhos_Dialogo_Modal.Medio,
                                       Nothing, ControleFoco, False, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saving is allowed when the checker sees edits or when the photo changed, since the photo
    ''' change is tracked separately on the controller.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty Or Me.Controlador.Mudou_Foto
    End Sub

    ''' <summary>
    ''' A disabled side list refuses every move. Otherwise the move goes ahead only if unsaved edits
    ''' are confirmed, and the checker is paused ahead of the row change.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(ByVal sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Busca_Lateral.IsEnabled Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If e.Cancelar_Mover = False Then
            Me._DChecker.Pausado = True
        End If
    End Sub

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' An index of -1 means nothing is selected, for example after Novo clears the list.
        If Me.Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        ' Choosing the row already being edited does nothing, which avoids reloading it.
        If Me.Controlador.Linha.Ordem = CType(Me.Busca_Lateral.SelectedItem, Filiais).Ordem Then Exit Sub

        ' Loads by Ordem (Usar_Ordem True) and stays on the current tab (Volta_Primeira_Aba
        ' False).
        Me.Editar(CType(Me.Busca_Lateral.SelectedItem, Filiais).Ordem, False, 0, True)
    End Sub

    Private Sub Tela_Parametros_Filial_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance, so this setup runs
        ' once per screen even though Loaded can fire again when the screen is re-parented.
        Static _hasLoaded As Boolean = False

        If _hasLoaded Then Exit Sub
        _hasLoaded = True

        ' The dock/undock button is hidden while the fiscal module is running.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        Me.Setar_Foco(0, False)

        ' Starts tracking only after Configura has bound the controller, so the loaded values are
        ' what later edits are compared against.
        Me._DChecker.Start()

        Me._Imagem_Fundo_Original = Me.Controlador.Linha.Imagem_Fundo_Menu
    End Sub

    ''' <summary>
    ''' Keys: F2 saves when B_Gravar is enabled, Esc closes through the control buttons (and so
    ''' through Antes_Fechar), F1 opens help for this screen, and F11 acts like Voltar. Each key is
    ''' marked handled only when it acts.
    ''' </summary>
    Private Sub Tela_Parametros_Filial_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            If Me.B_Gravar.IsEnabled Then
                e.Handled = True

                Me.B_Gravar.Focus()
                Me.B_Gravar.Gravar(False)
            End If
        End If
        If e.Key = Key.Escape Then
            If Me.Botoes_Controle_Tela.IsEnabled Then
                e.Handled = True

                Me.Botoes_Controle_Tela.Fechar()
            End If
        End If
        If e.Key = Key.F1 Then
            e.Handled = True
            Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
        End If
        If e.Key = System.Windows.Input.Key.F11 Then
            If Me.B_Voltar.IsEnabled Then
                e.Handled = True
                Me.B_Voltar_Click()
            End If
        End If
    End Sub

#Region " Menu "
    ''' <summary>
    ''' Only MENU_ALTERAR_CODIGO is handled. It needs a stored row (Ordem not 0) and a superuser;
    ''' otherwise a notice explains why. The change-code panel receives this screen, and focus goes
    ''' to its new-code field.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)
        Dim NomeMenu As String
        Dim Tela_Altera_Codigo As UC_Parametros_Filial_Altera_Codigo

        NomeMenu = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        Select Case NomeMenu
            Case "MENU_ALTERAR_CODIGO"
                If Me.Controlador.Linha.Ordem = 0 Then
                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Encontre ou grave um registro antes.",
                                   Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                ElseIf Ambiente.Usuario_Atual.Instancia.Superusuario = False Then
                    Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o código.",
                                   Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
                Else
                    Me._DChecker.Forcar_Carregar(True)

                    Tela_Altera_Codigo = New UC_Parametros_Filial_Altera_Codigo(Me)

                    Modulo_Animacoes.Exibir_Tela(Tela_Altera_Codigo, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True,
                                                 Tela_Altera_Codigo.Text_Novo_Codigo)
                End If
        End Select
    End Sub
#End Region

#Region " Rotina de Filtros de Pesquisa "
    ''' <summary>
    ''' Resets the form. Exit Function returns the Boolean default False, which happens when there
    ''' is no parent screen or when the user keeps the unsaved edits; a completed reset returns
    ''' True.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If Me.Tela_Busca Is Nothing Then Exit Function

        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Function
        End If

        Me.Carregando = True

        Funcoes.Limpa_Mensagens_Erro(Me)
        Me.B_Gravar.Ocultar_Gravado()
        Me.Busca_Lateral.Limpar(True)

        Me._UC_Geral.Codigo.IsEnabled = True

        ' A code of 0 means a blank new row. The checker is paused, a new row is created, the
        ' first tab is selected and the tabs are toggled off with Geral as the type argument; the
        ' save handler later turns them back on.
        If Novo_Codigo = 0 Then
            Me._DChecker.Pausado = True
            Me.Tela_Busca.Controlador.Nova_Linha()
            Me.Slider_Menu.SelectedIndex = 0
            Me.Slider_Menu.Habilita_Desabilita_Items(Of UC_Parametros_Filial_Geral)(False, Nothing)
        End If

        ' The code is written in both cases. For example, Novo(False, 15) keeps the current row
        ' and sets its Codigo to 15.
        Me.Tela_Busca.Controlador.Linha.Codigo = Novo_Codigo
        ' A nonzero code sends focus to Nome instead of Codigo, as Setar_Foco shows.
        Me.Setar_Foco(Novo_Codigo, Ignorar_Foco)

        ' With no parent, the screen is not on display yet, so the search screen is asked to show
        ' it.
        If Me.Parent Is Nothing Then
            Me.Tela_Busca.Exibe_Tela_Edicao()
        End If

        ' Unpaused before Start so that tracking resumes from the reset values.
        Me._DChecker.Pausado = False

        Me.UC_Geral.Oculta_Icones_IBGE()
        Me.UC_Contabilista.Oculta_Icones_IBGE()

        ' Only a blank new row restarts tracking here.
        If Novo_Codigo = 0 Then
            Me._DChecker.Start()
        End If

        Me.Carregando = False

        Return True
    End Function

    ''' <summary>
    ''' Acha1 runs on a thread-pool task. If the row is not found and Procura_Codigo is 0, a new row
    ''' is created and a message is shown, both posted to the Dispatcher because they touch bound
    ''' data and UI. The code after Await resumes on the calling context.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Await Task.Factory.StartNew(Sub()
                                        If Not Me.Tela_Busca.Controlador.Acha1(Valor_Localizar, Usar_Ordem) Then
                                            Me.Dispatcher.BeginInvoke(Sub()
                                                                          If Procura_Codigo = 0 Then
                                                                              Me._Tela_Busca.Controlador.Nova_Linha()
                                                                              Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.",
                                                                                                    Me.B_Novo, Nothing, Nothing, False, "OK",
                                                                                                    Tamanhos_Dialogo_Modal.Medio)
                                                                          End If
                                                                      End Sub)
                                        End If
                                    End Sub)

        If Me.Parent Is Nothing Then
            Me.Tela_Busca.Exibe_Tela_Edicao()
        End If

        ' A positive Valor_Localizar sends focus to Nome, as for an existing row.
        Me.Setar_Foco(Valor_Localizar, False)

        ' Busca_Lateral is enabled again after the row has been loaded.
        Me.Busca_Lateral.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Focus is placed only when the first tab is selected. A code above 0 goes to Nome; otherwise
    ''' focus goes to Codigo if it is enabled, or else to Nome with its text selected. With any
    ''' other tab selected, focus moves to the next element. Procura_Codigo is an Object compared
    ''' late-bound with 0.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub

        If Me.Slider_Menu.SelectedIndex = 0 Then
            Me._UC_Geral.Focus()

            If Procura_Codigo > 0 Then
                Me._UC_Geral.Nome.Focus()
            ElseIf Me._UC_Geral.Codigo.IsEnabled Then
                Me._UC_Geral.Codigo.Focus()
            Else
                Me._UC_Geral.Nome.Focus()
                Me._UC_Geral.Nome.SelectAll()
            End If
        Else
            Me.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next))
        End If
    End Sub
#End Region

#Region " Aba Inativo "
    ''' <summary>
    ''' Plays the storyboard that lowers or raises the inactive banner. Both keys must be resources
    ''' reachable from this screen, because a missing key gives Nothing to Begin.
    ''' </summary>
    Public Sub Exibir_Aba_Inativo(ByVal Desce_Aba As Boolean)
        If Desce_Aba Then
            CType(Me.TryFindResource("Desce_Inativo"), System.Windows.Media.Animation.Storyboard).Begin()
        Else
            CType(Me.TryFindResource("Sobe_Inativo"), System.Windows.Media.Animation.Storyboard).Begin()
        End If
    End Sub
#End Region

#Region " Aba Simples Nacional "
    ''' <summary>
    ''' Same pattern for the Simples Nacional banner, using the Desce_Simples and Sobe_Simples
    ''' storyboards.
    ''' </summary>
    Public Sub Exibir_Aba_Simples_Nacional(ByVal Desce_Aba As Boolean)
        If Desce_Aba Then
            CType(Me.TryFindResource("Desce_Simples"), System.Windows.Media.Animation.Storyboard).Begin()
        Else
            CType(Me.TryFindResource("Sobe_Simples"), System.Windows.Media.Animation.Storyboard).Begin()
        End If
    End Sub
#End Region

#Region " Aba Bloqueado "
    ''' <summary>
    ''' Same pattern for the blocked banner, using the Desce_Bloqueado and Sobe_Bloqueado
    ''' storyboards.
    ''' </summary>
    Public Sub Exibir_Aba_Bloqueado(ByVal Desce_Aba As Boolean)
        If Desce_Aba Then
            CType(Me.TryFindResource("Desce_Bloqueado"), System.Windows.Media.Animation.Storyboard).Begin()
        Else
            CType(Me.TryFindResource("Sobe_Bloqueado"), System.Windows.Media.Animation.Storyboard).Begin()
        End If
    End Sub
#End Region

#Region " Rotina de Log "
    ''' <summary>
    ''' Writes an intermediate-level entry under the Cadastros module for this screen. It tags the
    ''' entry with the edited row's Ordem, Codigo and Nome and with the logged-in branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Tipo_Log)
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(Modulo_Log.Cadastros, Me.Tela_Enum, Tipo, Nivel_Log.Intermediario, Descricao, Me.Controlador.Linha.Ordem, Me.Controlador.Linha.Codigo, Me.Controlador.Linha.Nome, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
#End Region

End Class
