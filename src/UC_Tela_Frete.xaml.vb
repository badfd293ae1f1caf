' Runs the edit screen for frete records, which is hosted by a generic Tela_Busca_Simples search
' screen that supplies the shared controller. The host must call Configura first, because Editar
' and Novo do nothing until _Tela_Busca is set. Loading (Editar), starting a new record (Novo),
' saving (the B_Gravar validation event), deleting (a confirmation dialog) and copying (a second
' search screen) all act on Controlador.Linha. A DirtyChecker over Grid_Host_Frete turns the save
' button on and off and guards every navigation away from unsaved changes. While loading or
' saving, a circular wait overlay covers the screen, and its hide callback restores focus and
' restarts dirty tracking.
Imports System.ComponentModel
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Excecoes

Public Class UC_Tela_Frete
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Identifies this screen to the F1 help and to Grava_Log; the detailed save log passes
    ''' Tela_Frete_Proprio instead.
    ''' </summary>
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Frete

#Region "Atributos"
    ''' <summary>
    ''' Holds a value only while the copy-source selection screen is open; Tela_Frete_KeyDown
    ''' ignores every key during that time, and the Terminou_Pesquisa handler sets it back to
    ''' Nothing.
    ''' </summary>
    Private WithEvents _Pesquisa_Frete As Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete)
    Private WithEvents _Controlador As Classe_Frete_Transporte_Proprio
    ''' <summary>
    ''' Tracks edits inside Grid_Host_Frete; its DirtyChanged event drives B_Gravar.IsEnabled, and
    ''' it is paused while a record loads so that loading does not count as an edit.
    ''' </summary>
    Public WithEvents _DChecker As DirtyChecker
    Private Property Busca_Lateral_Movendo As Boolean
    ''' <summary>
    ''' The two slider pages are fetched in Configura, so they stay Nothing until the host has
    ''' configured the screen.
    ''' </summary>
    Private WithEvents _UC_Geral As UC_Tela_Frete_Geral
    Private WithEvents _UC_Precos As UC_Tela_Frete_Precos
#End Region

#Region "Construtor"
    Public Sub New()
        InitializeComponent()
        ' The checker starts in the constructor, before any record is loaded, and is restarted
        ' after each load, new record, save and delete so the current values become the clean
        ' baseline.
        _DChecker = New DirtyChecker
        _DChecker.Container = Me.Grid_Host_Frete
        _DChecker.Start()
    End Sub
#End Region

#Region "Propriedades"
    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property
    Public ReadOnly Property Controlador As Classe_Frete_Transporte_Proprio
        Get
            Return _Controlador
        End Get
    End Property
    Public Property Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete)
    ''' <summary>
    ''' A new overlay is created for each load or save, and the controller's completion handler
    ''' hides whichever instance is stored here at that moment.
    ''' </summary>
    Public Property Espera_Circular As Espera_Circular
#End Region

#Region "Métodos"
    ''' <summary>
    ''' The parent arrives as the non-generic base type and is cast through Object to the closed
    ''' generic type; if the host is a different instantiation, DirectCast throws
    ''' InvalidCastException. Both the side list and this screen bind to the same controller
    ''' instance.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = DirectCast(CObj(Tela_Pai), Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete))
        _Controlador = _Tela_Busca.Controlador
        Me.Busca_Lateral.DataContext = Controlador
        Me.DataContext = Controlador

        ' Each child page gets Tela_Pai so it can reach this screen; the prices page is needed
        ' later for validation errors on "Pesos" and for resetting Combo_Tipo.
        _UC_Geral = Me.Slider_Menu.Retorna_UserControl(Of UC_Tela_Frete_Geral)()
        _UC_Geral.Tela_Pai = Me

        _UC_Precos = Me.Slider_Menu.Retorna_UserControl(Of UC_Tela_Frete_Precos)()
        _UC_Precos.Tela_Pai = Me
    End Sub
    ''' <summary>
    ''' Looks up Valor_Localizar through Controlador.Acha1 (by ordem when Usar_Ordem is True). If
    ''' nothing is found, Procura_Codigo decides the outcome: 0 opens a blank record and shows a
    ''' "not found" dialog, while any other value is written into Linha.Codigo. The side list calls
    ''' Editar(ordem, False, ordem, True).
    ''' </summary>
    Public Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        If _Tela_Busca Is Nothing Then Exit Sub
        ' The side list is disabled and the checker paused so that loading values neither marks
        ' the record dirty nor lets another selection start a second load; both are restored at
        ' the end.
        Me.Busca_Lateral.IsEnabled = False
        _DChecker.Pausado = True

        Dim _acho As Boolean

        Limpa_Mensagens_Erro(Me)

        Me.B_Gravar.Ocultar_Gravado()

        If Volta_Primeira_Aba = True Then
            Me.Slider_Menu.Seleciona_UserControl(Of UC_Tela_Frete_Geral)(Nothing)
        End If
        If Me.Slider_Menu.SelectedIndex = 1 Then
            ' Gambiarra, pois o Menu Lateral não está focavel Por isso não é lógico
            ' eu configurar os dados enquanto ele não está visivel

            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

        _Espera_Circular = New Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Me.Tela_Raiz, Me.Tela_em_Si, True)
        _acho = False

        ' _acho was already set to False above, so it ends up holding only this lookup's result.
        _acho = Controlador.Acha1(Valor_Localizar, Usar_Ordem)

        ' Procura_Codigo is an Object, so this comparison is late-bound. For example, Editar(7)
        ' with no match and the default Procura_Codigo of 0 calls Nova_Linha, shows the dialog,
        ' and then sets Codigo to 0 in the Else branch below.
        If Not _acho AndAlso Procura_Codigo = 0 Then
            Controlador.Nova_Linha()
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Me.B_Novo)
        End If

        ' A screen that is not yet in the visual tree (no Parent) is shown by the host first;
        ' restarting the checker then takes the loaded values as the baseline.
        If _acho Then
            If Me.Parent Is Nothing Then
                _Tela_Busca.Exibe_Tela_Edicao()
            End If

            _DChecker.Start()
        Else
            Controlador.Linha.Codigo = Procura_Codigo
            ' Valor_Localizar is compared late-bound as well; the edit screen is shown on a miss
            ' only for a positive lookup value, so a Nothing or 0 lookup never opens it from here.
            If Not Valor_Localizar Is Nothing AndAlso Valor_Localizar > 0 Then
                If Me.Parent Is Nothing Then
                    _Tela_Busca.Exibe_Tela_Edicao()
                End If
            End If
        End If

        ' The overlay fades out after 200 ms and focus then moves to the Nome field on the general
        ' page.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Sub() _UC_Geral.Nome.Focus())

        Me.Busca_Lateral.IsEnabled = True
        _DChecker.Pausado = False
    End Sub
    ''' <summary>
    ''' Returns False when the screen is not configured or when the user keeps unsaved changes (only
    ''' checked if Verificar_DChecker is True); otherwise it resets the record and returns True.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If _Tela_Busca Is Nothing Then Return False

        If Verificar_DChecker Then
            If _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Novo, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then Return False
        End If

        ' Nova_Linha replaces the controller's line first; the field resets below then clear UI
        ' state that binding alone does not reset (the Capital_Nome text, the Estado selection,
        ' the price type, the first slider page).
        _Controlador.Nova_Linha()

        Me.Controlador.Linha.Codigo = Novo_Codigo

        _UC_Geral.Nome.IsEnabled = True
        _UC_Geral.Capital_Nome.Text = ""
        _UC_Geral.Estado.IsEnabled = True
        _UC_Geral.Estado.SelectedIndex = -1
        _UC_Precos.Combo_Tipo.SelectedIndex = 0
        Me.Slider_Menu.SelectedIndex = 0

        Limpa_Mensagens_Erro(Me)

        If Me.Parent Is Nothing Then
            _Tela_Busca.Exibe_Tela_Edicao()
        End If

        ' The baseline is reset only for a plain new record; with a preset Novo_Codigo the checker
        ' is not restarted here.
        If Novo_Codigo = 0 Then
            _DChecker.Start()
        End If

        _UC_Geral.Codigo.Focus()

        Return True
    End Function
    Public Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
    End Sub
#End Region

#Region "Controles"
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save is possible exactly while the checker reports unsaved changes.
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub
    ''' <summary>
    ''' Setting e.Ocorreu_Erro to True tells B_Gravar the save failed. The checks run in order: the
    ''' corporate flag, then the user's permission, then the actual save with its validation
    ''' exceptions.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Copiar_Frete, Nothing, "", TextAlignment.Center, False, True, False)
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        ' Ordem 0 marks a record that was never saved: such a save needs the Incluir permission,
        ' while any other record needs Alterar. The flag is taken before Gravar_Linha, so it still
        ' describes the record as it was before saving.
        Dim _Novo_Frete As Boolean = (_Controlador.Linha.Ordem = 0)

        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Fretes", If(_Novo_Frete, Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), Me.B_Gravar, , True) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        ' Defaults used by the error dialog: focus returns to B_Novo on the general page unless a
        ' catch branch below names a specific field and page.
        Dim _Campo_Mensagem_Erro As Control = Me.B_Novo
        Dim _Aba_Controle As UserControl = _UC_Geral
        Dim _Erro As String = ""
        Dim _Mensagem_Log As String

        _Espera_Circular = New Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Me.Tela_Raiz, Me.Tela_em_Si, True)

        Try
            ' Error messages are cleared before each save attempt. The Nome warning is kept and
            ' shown after a successful save.
            Limpa_Mensagens_Erro(Me)
            ' The detailed log applies only to existing records (Ordem > 0) in branches that
            ' enable it. Old values are captured from the change tracker before Gravar_Linha so
            ' they can be compared afterwards.
            Dim _Coloca_Log_Detalhado As Boolean = (Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0)

            Dim _Log_Detalhado As New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado
            If _Coloca_Log_Detalhado Then
                _Log_Detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)
            End If
            ' Validation and key failures surface as the exceptions caught below; any exception
            ' skips the logging steps and reaches the error dialog path.
            _Controlador.Gravar_Linha()

            ' On success, the hide callback re-enables the side list, shows any warning kept on
            ' Nome and switches to its page, and restarts the checker so the saved values count as
            ' clean.
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True,
                                                     Sub()
                                                         Me.Busca_Lateral.IsEnabled = True

                                                         If Not String.IsNullOrWhiteSpace(_UC_Geral.Nome.Mensagem_Atencao) Then
                                                             Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", _UC_Geral.Nome.Mensagem_Atencao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, _UC_Geral.Nome, Nothing, "", TextAlignment.Center, False, True, False)

                                                             Slider_Menu.Seleciona_UserControl(Of UC_Tela_Frete_Geral)(_UC_Geral)
                                                         End If
                                                         _DChecker.Start()
                                                     End Sub)

            If _Coloca_Log_Detalhado Then

                ' Compares only Codigo, Nome and Inativo; each entry pairs the property name to
                ' read with the label shown in the log.
                Dim _Colunas_Comparar_Log As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)


                _Colunas_Comparar_Log.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Codigo",
                                                                                                                          .Nome_Campo_Apresentar = "Código"})

                _Colunas_Comparar_Log.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome",
                                                                                                                         .Nome_Campo_Apresentar = "Nome"})

                _Colunas_Comparar_Log.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Inativo",
                                                                                                                       .Nome_Campo_Apresentar = "Inativo"})

                _Log_Detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Cadastros, Enumerador.Tela_Origem_Logs.Tela_Frete_Proprio,
                           _Colunas_Comparar_Log, " Registro " & Controlador.Linha.Codigo)
            End If

            ' Both branches log the same Incluir_Alterar action, and only the text differs
            ' ("Gravou" for a new record, "Alterou" for an existing one), chosen by the flag
            ' captured before the save.
            If _Novo_Frete Then
                _Mensagem_Log = "Gravou o registro " & Controlador.Linha.Codigo
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Cadastros, S9_Classe_Dados.Util.Log.[Enum].Telas.Frete, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Incluir_Alterar, _Mensagem_Log)
            Else
                _Mensagem_Log = "Alterou o registro " & Controlador.Linha.Codigo
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Cadastros, S9_Classe_Dados.Util.Log.[Enum].Telas.Frete, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Incluir_Alterar, _Mensagem_Log)
            End If
            ' Leaves before the shared error overlay below, because the success path has already
            ' scheduled its own hide.
            Exit Sub
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            _Erro = ex.Message

            Select Case ex.Nome_Campo
                Case "Código"
                    _Campo_Mensagem_Erro = _UC_Geral.Codigo
                    _UC_Geral.Codigo.Mensagem_Erro = ex.Message
                Case "Nome"
                    _Campo_Mensagem_Erro = _UC_Geral.Nome
                    _UC_Geral.Nome.Mensagem_Erro = ex.Message
                Case "Estado"
                    _Campo_Mensagem_Erro = _UC_Geral.Estado
                    _UC_Geral.Estado.Mensagem_Erro = ex.Message
                Case "Pesos"
                    _Campo_Mensagem_Erro = _UC_Precos.Peso_Final_Por_Peso
                    _Aba_Controle = _UC_Precos
            End Select
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True
            _Erro = ex.Message

            If ex.Nome_Campo = "Nome" Then
                _Campo_Mensagem_Erro = _UC_Geral.Nome
                _UC_Geral.Nome.Mensagem_Atencao = "Já existe um Frete Próprio com esse nome."
            End If

        Catch ex As Chave_Duplicada
            e.Ocorreu_Erro = True
            _Erro = ex.Frase_Geral_Codigo
            _UC_Geral.Codigo.Mensagem_Erro = ex.Frase_Geral_Codigo
        Catch ex As Exception
            e.Ocorreu_Erro = True
            _Erro = ex.Message
        End Try

        ' Error path: once the overlay is hidden, a non-blank _Erro is shown with focus on the
        ' chosen control and the page holding it; an exception with a blank message shows nothing.
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True,
                                      Sub()
                                          If String.IsNullOrWhiteSpace(_Erro) = False Then
                                              Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", _Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, _Campo_Mensagem_Erro, Nothing, "", TextAlignment.Center, False, True, False)

                                              ' Muda a aba para a aba inválida
                                              Slider_Menu.Seleciona_UserControl(_Aba_Controle)
                                          End If
                                      End Sub)
    End Sub
    ''' <summary>
    ''' The discard check happens here, so Novo runs with its defaults and does not check again. F5
    ''' and the delete flow also reach the screen through this handler.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Novo, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then Exit Sub
        Novo()
    End Sub
    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Buscar, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then Exit Sub
        ' After the discard check, this screen fades out over 300 ms and focus goes to the host's
        ' Buscar field.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Busca.Buscar.Focus())
    End Sub
    Private Sub Tela_Frete_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method lives for each instance, so this focus setup runs
        ' only on the first Loaded of each screen and not when it is loaded again.
        Static Static_Tela_Frete_Fretes_Loaded As Boolean = False

        If Static_Tela_Frete_Fretes_Loaded Then Exit Sub
        Static_Tela_Frete_Fretes_Loaded = True

        If Ambiente.Seguranca.Habilita_Corporate Then
            _UC_Geral.Codigo.Focus()
        Else
            B_Buscar.Focus()
        End If
    End Sub
    Private Sub Tela_Frete_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Keys are ignored when they come from inside a dialog, while the copy search is open, or
        ' from outside any UC_Tela_Frete.
        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        Dim _Dialogo As S9_Funcoes.Dialogo
        _Dialogo = Arvore_Visual.Localiza_Visual_Parent(Of S9_Funcoes.Dialogo)(e.OriginalSource, Nothing)

        If _Dialogo IsNot Nothing Then Exit Sub

        If _Pesquisa_Frete IsNot Nothing Then Exit Sub

        Dim _Tela As UC_Tela_Frete = Nothing
        _Tela = Arvore_Visual.Localiza_Visual_Parent(Of UC_Tela_Frete)(e.OriginalSource, Nothing)

        If Not _Tela Is Nothing Then
            Dim _Ctrl As Boolean

            _Ctrl = Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.CONTROL)

            ' With Ctrl held, only Ctrl+P is acted on (it fills in the next code when Codigo is
            ' editable), and the method then exits, so Ctrl plus a function key does nothing.
            If _Ctrl Then
                Select Case e.Key
                    Case System.Windows.Input.Key.P
                        If Me._UC_Geral.Codigo.IsEnabled Then
                            _UC_Geral.Codigo_Clicou_Proximo_Codigo()
                        End If
                End Select
                Exit Sub
            End If

            Select Case e.Key
                Case Key.F1
                    Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
                Case Key.F2
                    ' Focus moves to B_Gravar before Gravar(False), so the editor that had focus
                    ' loses it before the save starts; the key counts as handled only if the
                    ' button was enabled.
                    If _Tela.B_Gravar.IsEnabled Then
                        'Grava o registro
                        _Tela.B_Gravar.Focus()
                        _Tela.B_Gravar.Gravar(False)
                        e.Handled = True
                    End If
                Case Key.F5
                    If _Tela.B_Novo.IsEnabled Then
                        ' F5 - insere novo registro
                        _Tela.B_Novo_Click()
                        e.Handled = True
                    End If
                Case Key.Escape
                    ' Escape is always marked handled, whether or not the header actually closes
                    ' the screen.
                    e.Handled = True
                    Me.Cabecalho.Fechar()
                Case Key.F11
                    If _Tela.B_Buscar.IsEnabled Then
                        _Tela.B_Buscar_Click(Nothing, Nothing)
                        e.Handled = True
                    End If
            End Select
        End If
    End Sub
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' Closing is cancelled when the user chooses to keep unsaved changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Novo, "Existem alterações não gravadas. Deseja sair assim mesmo?")
    End Sub
    ''' <summary>
    ''' Copying is allowed only with the corporate flag on and only into a record that was never
    ''' saved (Ordem 0). The source record is then picked in a separate search screen whose filter
    ''' starts cleared and has its save and clear buttons hidden.
    ''' </summary>
    Private Sub B_Copiar_Frete_Click(sender As Object, e As RoutedEventArgs) Handles B_Copiar_Frete.Click
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Dialogo.Exibir(Me.Tela_Raiz,
                           Me.Tela_em_Si,
                           "Atenção",
                           Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing,
                           Me.B_Copiar_Frete,
                           Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If Controlador.Linha.Ordem > 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Não é possível copiar frete com um registro selecionado." & vbNewLine &
                           "Por favor, clique no botão Novo para utilizar essa função.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing,
                           Me.B_Novo,
                           Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        _DChecker.Forcar_Carregar(True)
        _Pesquisa_Frete = New Tela_Busca_Simples(Of S9DbContext,
                                                Frete,
                                                View_Frete_Proprio_Busca,
                                                Classe_Frete_Transporte_Proprio,
                                                UC_Tela_Frete)("Fretes Próprios - Busca",
                                                            {"Busca_Simples_Frete"},
                                                            "",
                                                            "",
                                                            "Nome",
                                                            New UC_Frete_Busca_Filtro_Transporte_Proprio)

        With _Pesquisa_Frete.Controlador.Controlador_Frete_Filtro
            .Limpar_Propriedades()
        End With

        Dim _UC As UC_Frete_Busca_Filtro_Transporte_Proprio
        _UC = _Pesquisa_Frete.UserControl_Filtro

        _UC.B_Gravar.Visibility = Visibility.Collapsed
        _UC.B_Limpar.Visibility = Visibility.Collapsed

        _Pesquisa_Frete.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_em_Si, Me.B_Gravar, "", New Thickness(0, 0, 0, 0), Me.B_Copiar_Frete, False, True, True, True, True)
    End Sub
    ''' <summary>
    ''' The field is cleared before the cancel check, so keyboard shortcuts work again even when the
    ''' user cancels the selection.
    ''' </summary>
    Private Sub Pesquisa_Frete_Copiar_Pesquisa_Concluida(Cancelado As Boolean, Entidade_Selecionada As View_Frete_Proprio_Busca) Handles _Pesquisa_Frete.Terminou_Pesquisa
        _Pesquisa_Frete = Nothing
        If Cancelado = True Then Exit Sub

        Copiar_Frete(Entidade_Selecionada.Ordem)
    End Sub
    '************** Métodos de Ajuda **************
    Private _ajudaPopup As Ajuda_Frete
    ''' <summary>
    ''' A new help popup is created only when no popup exists or the previous one has closed, so
    ''' repeated clicks never stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Frete_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Frete.MouseUp
        If _ajudaPopup IsNot Nothing Then
            If _ajudaPopup.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
                Exit Sub
            End If
        End If
        _ajudaPopup = New Ajuda_Frete

        _ajudaPopup.Mostrar(Me, Me.B_Ajuda_Frete)
    End Sub
    '************** Métodos da Classe de Controle **************
    Private Sub Classe_Frete_Proprio_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Classe_Frete_Transporte_Proprio_Pesquisa_Concluida
        Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                 S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True,
                                                                                         Sub() _UC_Geral.Nome.Focus())
                                                 Me.Busca_Lateral.IsEnabled = True
                                                 _DChecker.Start()
                                             End Sub))
    End Sub
    '************** Métodos relacionados ao controle Busca Lateral **************
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' SelectedIndex -1 means the selection was cleared, not a record chosen.
        If Me.Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If Me.DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then Exit Sub

        ' Picking the record that is already loaded does nothing, so the screen is not reloaded
        ' needlessly.
        If Controlador.Linha.Ordem = DirectCast(Me.Busca_Lateral.SelectedItem, View_Frete_Proprio_Busca).Ordem Then
            Exit Sub
        End If

        Dim _Registro_Ordem As Integer
        _Registro_Ordem = DirectCast(Me.Busca_Lateral.SelectedItem, View_Frete_Proprio_Busca).Ordem

        ' The ordem is passed as both the lookup value and the fallback code, with an ordem-based
        ' lookup, and the current page stays selected.
        Editar(_Registro_Ordem, False, _Registro_Ordem, True)
        Setar_Foco(DirectCast(Me.Busca_Lateral.SelectedItem, View_Frete_Proprio_Busca).Ordem)
    End Sub
#End Region

#Region "Apagar"
    ''' <summary>
    ''' After the Apagar permission check, a Sim/Não dialog opens with "Não" as its default, and the
    ''' answer arrives in DeleteConfirmed.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        If Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Fretes", Seguranca.Classe_Segurancas.Tipo_Funcao.Apagar,
                                                                           Me.B_Apagar, , True) = False Then Exit Sub
        Dim _Dialogo As Dialogo = Nothing

        _Dialogo = New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si,
                           "Apagar",
                           "Deseja apagar esse registro?",
                           {"Sim", "Não"},
                           {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                           False,
                           "Não", Tamanhos_Dialogo_Modal.Grande)

        AddHandler _Dialogo.Dialogo_Concluido, AddressOf DeleteConfirmed
    End Sub
    Private Sub DeleteConfirmed(d As Dialogo, args As Dialogo_Concluido_EventArgs)
        ' Any answer other than "Não" goes on to delete the record.
        If d.Botao_Selecionado = "Não" Then
            ' Volta o foco para o botão Apagar
            Me.B_Apagar.Focus()
            Exit Sub
        End If

        Try
            Dim _Entidade_Codigo As Long
            Dim _Log_Apagar As String

            ' Code, ordem, name and state are read before Apagar_Linha so that the log text
            ' describes the record being removed.
            _Entidade_Codigo = Controlador.Linha.Codigo
            _Log_Apagar = "Ordem:" & Controlador.Linha.Ordem & " Código:" & Controlador.Linha.Codigo & " Nome:" & Controlador.Linha.Nome & " Estado:" & Controlador.Controlador_Frete_Estado.Linha.Estado

            _Controlador.Apagar_Linha()
            Grava_Log("Apagou registro: " & _Entidade_Codigo, Funcoes_Util_Dados.Tipo_Log.Apagou)

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Cadastros, S9_Classe_Dados.Util.Log.[Enum].Telas.Frete, S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.Apagar, _Log_Apagar)

            ' Restarting the checker first leaves nothing unsaved, so B_Novo_Click's discard check
            ' passes and a blank record follows without a prompt.
            _DChecker.Start()

            B_Novo_Click()
        Catch ex As Falha_Insercao
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Falha_Exclusao
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
#End Region

#Region "Copiar Frete"
    Private Async Sub Copiar_Frete(Entidade_Ordem As Integer)
        ' -1 is passed as the destination code together with the source ordem chosen in the copy
        ' search.
        Dim _Cod_Frete_Destino As Integer = -1

        ' Existe um método que cria todos os fretes pela quantidade, para não repetir código, eu criarei
        ' um Frete a parte e depois copiaremos seus dados para o Frete já existente

        Try
            _Controlador.Copiar_Linha_De_Frete(_Cod_Frete_Destino, Entidade_Ordem)

            ' The success dialog runs through Dispatcher.Invoke and tells the user the copy exists
            ' only until Gravar is clicked; the checker is then asked to check again, so B_Gravar
            ' follows the copied values.
            Dispatcher.Invoke(Sub()
                                  Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "Os dados do frete selecionado foram copiados. Clique em Gravar para criar o novo registro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)

                                  _DChecker.Verifica_DirtyCheck(False)
                              End Sub)
        Catch ex As Exception
            Dispatcher.Invoke(Sub()
                                  Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Copiar_Frete, Nothing, "", TextAlignment.Center, False, True, False)
                              End Sub)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Writes a low-level Cadastros log entry tagged with Tela_Enum, the Ordem of the controller's
    ''' current line at the time of the call, and the current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros,
                                                           Tela_Enum,
                                                           Tipo,
                                                           Funcoes_Util_Dados.Nivel_Log.Baixo,
                                                            Descricao,
                                                            _Controlador.Linha.Ordem,
                                                            0,
                                                            "",
                                                            Ambiente.Filial_Atual.Instancia.Ordem,
                                                            0, False)
    End Sub

End Class
