' Edit screen for one operation record, either entry or exit, shown inside a parent search screen
' that owns the shared controller. Configura must run first: it takes the controller from the
' parent, gets the tab user controls from Slider_Menu, binds DataContext and starts the dirty
' checker over Grid_Host. Editar and Novo load or reset Controlador.Linha, and the dirty checker
' enables B_Gravar once the user edits something. B_Gravar's Valida_Gravacao handler saves through
' the controller, writes the logs and turns validation exceptions into a field error, a focus
' target and a tab change. Keyboard shortcuts, the side list and the menu all route through these
' same members.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Public Class Tela_Operacoes
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Picks the origin used for help, plain logs and detailed logs. Any Operacao other than Saida,
    ''' including Entrada, maps to the entry origin.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            If Controlador.Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Saida Then
                Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Configuracao_Sistema_Operacao_Saida
            Else
                Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Configuracao_Sistema_Operacao_Entrada
            End If
        End Get
    End Property

    ''' <summary>
    ''' Watches Grid_Host for edits. Start takes a new clean baseline after a load, save or delete,
    ''' and Pausado stops row replacements from counting as edits.
    ''' </summary>
    Protected WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    Protected _UC_Geral As UC_Operacoes_Geral
    Protected _UC_Impressao As UC_Operacoes_Impressao
    Protected _UC_Avancado As UC_Operacoes_Avancado
    Protected _UC_Filiais As UC_Operacoes_Filiais
    Protected _UC_Fiscal As UC_Operacoes_Fiscal
    Protected _UC_Observacoes As UC_Operacoes_Observacoes
    ''' <summary>
    ''' Declared WithEvents so Confirmou_Alteracao reaches the handler below. A new instance is
    ''' created each time the change-code menu item is chosen.
    ''' </summary>
    Private WithEvents _Tela_Altera_Codigo As UC_Operacoes_Altera_Codigo

    Private _Espera_Circular_Editar As S9_Funcoes.Espera_Circular

    ''' <summary>
    ''' Assigned by Configura through a cast from the non-generic parent type. Novo returns False
    ''' while it is Nothing.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Operacoes, S9_Classe_Dados.Operacoes, S9_Classes.Classe_Operacoes, Tela_Operacoes)
    Public Property Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Operacoes, S9_Classe_Dados.Operacoes, S9_Classes.Classe_Operacoes, Tela_Operacoes)
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Operacoes, S9_Classe_Dados.Operacoes, S9_Classes.Classe_Operacoes, Tela_Operacoes))
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' The same controller object the parent holds, and also this screen's DataContext, so the
    ''' bindings and the code here read one Linha.
    ''' </summary>
    Public WithEvents _Controlador As S9_Classes.Classe_Operacoes
    Public Property Controlador As S9_Classes.Classe_Operacoes
        Get
            Return _Controlador
        End Get
        Set(value As S9_Classes.Classe_Operacoes)
            _Controlador = value
        End Set
    End Property 'Usado para Busca

    Public ReadOnly Property UC_Geral As UC_Operacoes_Geral
        Get
            Return _UC_Geral
        End Get
    End Property
    Public ReadOnly Property UC_Impressao As UC_Operacoes_Impressao
        Get
            Return _UC_Impressao
        End Get
    End Property
    Public ReadOnly Property UC_Avancado As UC_Operacoes_Avancado
        Get
            Return _UC_Avancado
        End Get
    End Property
    Public ReadOnly Property UC_Filiais As UC_Operacoes_Filiais
        Get
            Return _UC_Filiais
        End Get
    End Property
    Public ReadOnly Property UC_Fiscal As UC_Operacoes_Fiscal
        Get
            Return _UC_Fiscal
        End Get
    End Property
    Public ReadOnly Property UC_Observacoes As UC_Operacoes_Observacoes
        Get
            Return _UC_Observacoes
        End Get
    End Property

    Public ReadOnly Property DChecker As S9_DirtyChecker.DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    ''' <summary>
    ''' True only while Editar runs, from before the background lookup until focus has been set.
    ''' </summary>
    Public ReadOnly Property Carregando As Boolean
        Get
            Return _Carregando
        End Get
    End Property

    ''' <summary>
    ''' Works out which menu entry was clicked from the event's original source. Strings other than
    ''' the two cases are ignored.
    ''' </summary>
    Private Sub Menu_Opcoes_Op_Click(sender As Object, e As RoutedEventArgs)
        '---Respostas dos Menus
        Dim Menu_Click As String = S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        Select Case Menu_Click
            Case "MENU_CONFIGURAR_TELA"
                Dim Focar_Control As System.Windows.UIElement = Nothing

                ' Only entry operations need Permite_Abrir_Configuracao_Entrada. Exit operations
                ' always open the configuration screen.
                If Controlador.Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada AndAlso Not Controlador.Permite_Abrir_Configuracao_Entrada Then
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, B_Novo)
                    Exit Sub
                End If

                ' Starts from a blank element so the focus callback always has a target, even when
                ' none of the tabs below is visible.
                Focar_Control = New System.Windows.UIElement

                ' Focus goes back to a control on the first visible tab, checked in the order
                ' Geral, Impressao, Fiscal, Avancado, Filiais, Observacoes. On Geral that is
                ' Codigo while it is editable, which is true for a new record, and Nome otherwise.
                If _UC_Geral.IsVisible Then
                    If _UC_Geral.Codigo.IsEnabled Then
                        Focar_Control = _UC_Geral.Codigo
                    Else
                        Focar_Control = _UC_Geral.Nome
                    End If
                ElseIf _UC_Impressao.IsVisible Then
                    Focar_Control = _UC_Impressao.Ticket_Padrao_Filiais
                ElseIf _UC_Fiscal.IsVisible Then
                    Focar_Control = _UC_Fiscal.Modelo_Nota
                ElseIf _UC_Avancado.IsVisible Then
                    Focar_Control = _UC_Avancado.Estoque_Ao_Gravar
                ElseIf _UC_Filiais.IsVisible Then
                    Focar_Control = _UC_Filiais.Filiais_Permitidas
                ElseIf _UC_Observacoes.IsVisible Then
                    Focar_Control = _UC_Observacoes.Observacoes
                End If

                Dim Tela_Filtro As New Tela_Operacoes_Configuracoes(Focar_Control)
                Tela_Filtro.Tela_Pai = Me
                ' The final lambda is the callback that returns focus to the control chosen above.
                S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Filtro, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() Focar_Control.Focus())
            Case "MENU_ALTERAR_CODIGO"
                '---Permissão para alterar o Chave
                Dim Permite_Alterar As Boolean = (Controlador.Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada AndAlso Controlador.Controlador_Permissoes.OPERACOES_ENTRADA_PODE_ALTERAR_CODIGO) _
                                                 OrElse (Controlador.Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Saida AndAlso Controlador.Controlador_Permissoes.OPERACOES_SAIDA_PODE_ALTERAR_CODIGO)


                If Permite_Alterar = False Then
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o código.",,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,,, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
                    Exit Sub
                Else
                    ' The dialog starts with the current code. The confirmed code comes back
                    ' through _Tela_Altera_Codigo_Confirmou_Alteracao, which saves at once.
                    _Tela_Altera_Codigo = New UC_Operacoes_Altera_Codigo(Controlador.Linha.Codigo)
                    _Tela_Altera_Codigo.Tela_Pai = Me
                    S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Altera_Codigo, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)

                    Return
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Marks the key handled first and clears that only in Case Else. So F1, F2, F5, Esc and F11
    ''' are swallowed even when their button is disabled. With Ctrl held every key is swallowed, and
    ''' only Ctrl+P acts: it requests the next code, and only while Codigo is editable.
    ''' </summary>
    Private Sub Tela_Operacoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        If JaltaRio_Funcoes.Teclado.IsKeyDown(System.Windows.Input.Keyboard.PrimaryDevice, JaltaRio_Funcoes.Teclado.Teclas_Sistema.CTRL) Then
            Select Case e.Key
                Case Key.P
                    If _UC_Geral.Codigo.IsEnabled = True Then _UC_Geral.Codigo_Clicou_Proximo_Codigo(sender, e)
            End Select
            Exit Sub
        End If

        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' Focusing B_Gravar before saving moves focus out of the field being edited. In
                ' WPF that lets a binding that updates on lost focus push its value before Gravar
                ' runs.
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then
                    B_Novo_Click()
                End If
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Key.F11
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private _Carregando As Boolean

    ''' <summary>
    ''' Loaded can fire again when the screen re-enters the visual tree. A Static local in an
    ''' instance method is kept per instance, so this setup runs once per screen.
    ''' </summary>
    Protected Sub Tela_Operacoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static jaExecutou As Boolean = False
        If jaExecutou Then Exit Sub
        jaExecutou = True

        Setar_Foco()

        ' Takes the baseline again after the initial focus, so the form counts as clean at first
        ' display.
        _DChecker.Start()

        Esconde_Campos_Fiscal()

    End Sub

    ''' <summary>
    ''' B_Gravar stays enabled only while there are unsaved edits.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Validation and save handler. Ocorreu_Erro starts True and only the success path sets it
    ''' False, so every early exit or caught exception reports failure. componente and SliderOk
    ''' default to B_Gravar and the Geral tab. The catch blocks retarget them to the failing field
    ''' and its tab, and the shared dialog at the end uses them.
    ''' </summary>
    Private Sub B_Gravar_Gravando_Exibido(ByVal sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim componente As System.Windows.FrameworkElement
        Dim DadoErrado As String
        Dim SliderError As UserControl
        Dim SliderOk As UserControl


        e.Ocorreu_Erro = True

        componente = B_Gravar
        SliderOk = UC_Geral

        ' The permission checked depends on the direction (table name) and on Ordem. Ordem 0 means
        ' a new record and checks Incluir, any other value checks Alterar. Ocorreu_Erro is already
        ' True here.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, If(Controlador.Linha.Tipo_Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada, "Operacoes_Entrada", "Operacoes_Saida") _
                                                                      , If(Controlador.Linha.Ordem = 0, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        ' Captured before Gravar_Linha runs, so the log type reflects whether the record was new
        ' when the save started.
        Dim inclusao As Boolean = Controlador.Linha.Ordem = 0

        'PERMISSÃO PARA TRABALHAR COM LOGS DETALHADOS
        Dim Gravar_Log_Detalhado = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0
        'Criando o objeto logDetalhado
        Dim Log_Detalhado As New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado
        'Método para verificar as propriedades do objeto e seus valores antes para gravar as alterações feitas pelo cliente
        If Gravar_Log_Detalhado Then Log_Detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)


        Try

            '---Acerta Focos em Controls de outras TsbControl
            If inclusao Then UC_Impressao.Ticket_Padrao_Filiais.Focus()

            Controlador.Gravar_Linha()

            ' A warning left on the Nome field is shown after a successful save and does not undo
            ' it.
            If Not _UC_Geral.Nome.Mensagem_Atencao = String.Empty Then
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _UC_Geral.Nome.Mensagem_Atencao,,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, _UC_Geral.Nome)
            End If

            ' Takes a new baseline so the just-saved values count as clean and B_Gravar is
            ' disabled again.
            _DChecker.Start()

            ' The code is locked after a save. From then on it can change only through the
            ' change-code menu item.
            _UC_Geral.Codigo.IsEnabled = False
            Libera_Menu()

            ' This is only a warning, shown when stock is set to take effect at save time and the
            ' system has a fiscal series. The save has already happened.
            If Controlador.Linha.Momento_Efetiva_Estoque = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Momento_Efetiva_Estoque.No_Gravar) _
                        AndAlso S9_Ambiente.Ambiente.Sistema.Instancia.Tem_Serie_Fiscal Then
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A operação foi configurada para efetivar o estoque ao Gravar. Não indicamos essa configuração para operações que serão utilizadas no Shop 9 Fiscal.",,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, B_Novo)
            End If

            e.Ocorreu_Erro = False

            B_Novo.Focus()

            If inclusao Then
                Grava_Log("Código " & Controlador.Linha.Codigo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Inclusao)
            Else
                Grava_Log("Código " & Controlador.Linha.Codigo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Alteracao)
            End If

            If Gravar_Log_Detalhado Then
                'Criando uma lista para valores a serem apresentados no LOG
                Dim classe = New List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                'Campos a apresentar na tabela log_detalhe_dados   
                classe.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Codigo", .Nome_Campo_Apresentar = "Código"})
                classe.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})
                classe.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"})
                classe.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Calcula_Impostos", .Nome_Campo_Apresentar = "Calcula Impostos"})
                classe.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Tipo", .Nome_Campo_Apresentar = "Tipo"})
                classe.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome_Nota", .Nome_Campo_Apresentar = "Nota"})
                'Gravando o Log Detalhado
                Log_Detalhado.Gravar_Log_Detalhado(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Configuracao_Sistema, Tela_Enum, classe, " Registro " & Controlador.Linha.Codigo)
            End If

            ' Leaves before the shared error dialog at the end, which only the catch blocks reach.
            Exit Sub

        Catch oErr As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' For a blank required field, old field errors are cleared and the field name is
            ' mapped to its control, which also gets the message inline. Fiscal fields and Tabela
            ' de Preços also move SliderOk to their tab. A name not listed leaves focus on
            ' B_Gravar and the tab on Geral.
            e.Ocorreu_Erro = True

            S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

            If oErr.Nome_Campo = "Código" Then
                componente = _UC_Geral.Codigo
                _UC_Geral.Codigo.Mensagem_Erro = oErr.Message
            ElseIf oErr.Nome_Campo = "Nome" Then
                componente = _UC_Geral.Nome
                _UC_Geral.Nome.Mensagem_Erro = oErr.Message
            ElseIf oErr.Nome_Campo = "Nome para Nota" Then
                componente = _UC_Geral.Nome_Nota
                _UC_Geral.Nome_Nota.Mensagem_Erro = oErr.Message
            ElseIf oErr.Nome_Campo = "Tipo da Operação" Then
                If Controlador.Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada Then
                    componente = _UC_Geral.Tipo_Operacao_Entrada
                    _UC_Geral.Tipo_Operacao_Entrada.Mensagem_Erro = oErr.Message
                Else
                    componente = _UC_Geral.Tipo_Operacao_Saida
                    _UC_Geral.Tipo_Operacao_Saida.Mensagem_Erro = oErr.Message
                End If
            ElseIf oErr.Nome_Campo = "Modelo" Then
                If Controlador.Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada Then
                    componente = _UC_Fiscal.Modelo_Nota_Entrada
                    _UC_Fiscal.Modelo_Nota_Entrada.Mensagem_Erro = oErr.Message
                Else
                    componente = _UC_Fiscal.Modelo_Nota
                    _UC_Fiscal.Modelo_Nota.Mensagem_Erro = oErr.Message
                End If
                SliderOk = _UC_Fiscal
            ElseIf oErr.Nome_Campo = "Série" Then
                componente = _UC_Fiscal.Serie_Nota
                _UC_Fiscal.Serie_Nota.Mensagem_Erro = oErr.Message
                SliderOk = _UC_Fiscal
            ElseIf oErr.Nome_Campo = "Série Nota Scan" Then
                componente = _UC_Fiscal.Serie_Nota_Scan
                _UC_Fiscal.Serie_Nota_Scan.Mensagem_Erro = oErr.Message
                SliderOk = _UC_Fiscal
            ElseIf oErr.Nome_Campo = "Subsérie" Then
                componente = _UC_Fiscal.Subserie_Nota
                _UC_Fiscal.Subserie_Nota.Mensagem_Erro = oErr.Message
                SliderOk = _UC_Fiscal
            ElseIf oErr.Nome_Campo = "Tabela de Preços" Then
                componente = _UC_Avancado.Tabela_Precos
                _UC_Avancado.Tabela_Precos.Mensagem_Erro = oErr.Message
                SliderOk = _UC_Avancado
            ElseIf oErr.Nome_Campo = "Operação de Venda" Then
                componente = _UC_Geral.Operacao_Fiscal
                _UC_Geral.Operacao_Fiscal.Mensagem_Erro = oErr.Message
            End If

            DadoErrado = oErr.Message
        Catch oErr As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Ocorreu_Erro is still True from the start. Some cases only switch the tab, such as
            ' Expedição and Finalidade, and leave focus on B_Gravar. Only the type cases also set
            ' an inline message.
            S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

            Select Case oErr.Nome_Campo
                Case "Movimenta Dinheiro"
                    If Controlador.Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Saida Then
                        componente = _UC_Geral.Dinheiro_Saida
                    Else
                        componente = _UC_Geral.Dinheiro_Entrada
                    End If

                Case "Expedição"
                    SliderOk = _UC_Avancado
                Case "Efetivar Estoque Financeiro"
                    componente = _UC_Avancado.Estoque_Apos_Financeiro
                    SliderOk = _UC_Avancado
                ' Every one of these names maps to the exit type selector on Geral.
                Case "Tipo Saida", "Tipo 'Reserva de Mercadorias'", _
                     "Tipo 'Venda para Entrega Futura'", "Tipo 'Pedido de Venda'"
                    componente = _UC_Geral.Tipo_Operacao_Saida
                    _UC_Geral.Tipo_Operacao_Saida.Mensagem_Erro = oErr.Message
                Case "Tipo Entrada", "Tipo 'Importar XML / Nota de Importação'"
                    componente = _UC_Geral.Tipo_Operacao_Entrada
                    _UC_Geral.Tipo_Operacao_Entrada.Mensagem_Erro = oErr.Message
                Case "Filiais"
                    componente = _UC_Filiais.Filiais_Permitidas
                    SliderOk = _UC_Filiais
                Case "Finalidade"
                    SliderOk = UC_Fiscal
                Case "Importada Fiscal Estoque"
                    SliderOk = _UC_Geral
                    componente = _UC_Geral.Estoque_Saida
                Case "Importada Fiscal Financeiro"
                    SliderOk = _UC_Geral
                    componente = _UC_Geral.Dinheiro_Saida
                Case "Operação"
                    SliderOk = _UC_Geral
                    componente = _UC_Geral.Operacao_Fiscal
            End Select

            DadoErrado = oErr.Message

        Catch oErr As S9_Excecao.Excecoes.Validacao.Campo_Corporate
            ' Both cases point at controls on the Geral tab, so SliderOk keeps its default.
            S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

            Select Case oErr.Nome_Campo
                Case "Permite Importar XML"
                    componente = _UC_Geral.Importa_XML_Entrada
                Case "Permite Dados da Importação"
                    componente = _UC_Geral.Dados_Importacao
            End Select

            DadoErrado = oErr.Message
        Catch oErr As Exception
            ' Any other failure keeps B_Gravar enabled so the user can try the save again.
            e.Ocorreu_Erro = True
            B_Gravar.IsEnabled = True

            DadoErrado = oErr.Message
        End Try

        ' Compares the tab on screen with the tab that owns the error. When the dialog closes, the
        ' tab is switched and the control focused only if they differ. For example, a Série error
        ' while Geral is showing moves to the Fiscal tab and focuses Serie_Nota.
        SliderError = CType(Me.Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).UserControl
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", DadoErrado,,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, componente, Sub()
                                                                                                                                                  If Not SliderError.Equals(SliderOk) Then Slider_Menu.Seleciona_UserControl(SliderOk, componente)
                                                                                                                                              End Sub)

    End Sub

    ''' <summary>
    ''' Shared by the button and F5. Novo(True) first asks whether to discard unsaved edits.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        Novo(True)
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        ' Deletion is refused for an unsaved record (Ordem 0), for an operation already in use,
        ' and for a moved operation when the branch uses fiscal modules. These checks run in that
        ' order and stop at the first match.
        If Controlador.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre um registro para apagar.",,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, B_Apagar)
            Exit Sub
        ElseIf Controlador.Verifica_Se_Operacao_Foi_Utilizada Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", $"Essa Operação já foi utilizada no sistema e não pode ser apagada",,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, B_Apagar)
            Exit Sub
        ElseIf S9_Ambiente.Ambiente.Filial_Atual.Instancia.Utilizo_Modulos_Fiscais AndAlso Controlador.Verifica_Operacao_Movimentada Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Por utilizar o sistema para emissão de Documentos Fiscais, esta função está desabilitada.",,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, B_Apagar)
            Exit Sub
        Else

            Dim Tela_Confirmar As New Tela_Confirmar_Apagar

            AddHandler Tela_Confirmar.Confirmou_Exclusao, Sub()
                                                              Try
                                                                  ' The name is read before Apagar_Linha because the
                                                                  ' log message needs the deleted record's name.
                                                                  Dim nome As String = Controlador.Linha.Nome
                                                                  Controlador.Apagar_Linha()
                                                                  Grava_Log("Apagou registro: " & nome, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Exclusao)
                                                                  ' Taking a new baseline before B_Novo_Click means
                                                                  ' Novo(True) finds nothing dirty and does not ask to
                                                                  ' discard changes.
                                                                  _DChecker.Start()
                                                                  B_Novo_Click()
                                                              Catch ex As Exception
                                                                  S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,, S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,, B_Apagar)
                                                              End Try
                                                          End Sub

            Tela_Confirmar.Info3.Visibility = Visibility.Hidden
            Tela_Confirmar.Mostar(Tela_Raiz, Tela_Em_Si, If(Controlador.Linha.Tipo_Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada, "Operacoes_Entrada", "Operacoes_Saida"), B_Apagar)
        End If
    End Sub


    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when the user declines to discard unsaved edits.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
    End Sub

    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        ' A disabled list always blocks the move. Otherwise, once the user agrees to discard, the
        ' checker is paused so the coming row swap is not seen as an edit.
        If Busca_Lateral.IsEnabled = False Then
            e.Cancelar_Mover = True
        Else
            e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
            If Not e.Cancelar_Mover Then _DChecker.Pausado = True
        End If
    End Sub

    Private Sub Busca_Lateral_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' Index -1 means the list was cleared, as Novo does through Busca_Lateral.Limpar, and is
        ' ignored. Choosing the row already loaded skips the reload.
        If Busca_Lateral.SelectedIndex <> -1 Then
            If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then
                If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, S9_Classe_Dados.Operacoes).Ordem Then
                    Exit Sub
                End If

                ' Loads by Ordem, keeps the current tab, and leaves Procura_Codigo at 0 so a
                ' missing row falls back to a new record.
                Editar(CType(Busca_Lateral.SelectedItem, S9_Classe_Dados.Operacoes).Ordem, False, , True)
            End If
        End If
    End Sub

    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Disabling the screen before Remove_Tela stops further input while the parent removes it.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub

        IsEnabled = False
        Tela_Pai.Remove_Tela()
    End Sub

    ''' <summary>
    ''' Writes the new code into the row and the text box, then saves at once through
    ''' B_Gravar.Gravar(True).
    ''' </summary>
    Private Sub _Tela_Altera_Codigo_Confirmou_Alteracao(Novo_Codigo As Long) Handles _Tela_Altera_Codigo.Confirmou_Alteracao
        Controlador.Linha.Codigo = Novo_Codigo
        _UC_Geral.Codigo.Text = Novo_Codigo
        B_Gravar.Gravar(True)
    End Sub

    ''' <summary>
    ''' Must run before anything else, because every other member reads the fields set here. CType
    ''' throws InvalidCastException when the parent is not the generic search screen for operations.
    ''' </summary>
    Public Overridable Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Pai = CType(Tela_Pai, Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Operacoes, S9_Classe_Dados.Operacoes, S9_Classes.Classe_Operacoes, Tela_Operacoes))
        _Controlador = _Tela_Pai.Controlador

        _UC_Geral = Slider_Menu.Retorna_UserControl(Of UC_Operacoes_Geral)()
        _UC_Geral.Tela_Pai = Me
        _UC_Impressao = Slider_Menu.Retorna_UserControl(Of UC_Operacoes_Impressao)()
        _UC_Geral.Tela_Pai = Me
        _UC_Avancado = Slider_Menu.Retorna_UserControl(Of UC_Operacoes_Avancado)()
        _UC_Avancado.Tela_Pai = Me
        _UC_Filiais = Slider_Menu.Retorna_UserControl(Of UC_Operacoes_Filiais)()
        _UC_Filiais.Tela_Pai = Me
        _UC_Fiscal = Slider_Menu.Retorna_UserControl(Of UC_Operacoes_Fiscal)()
        _UC_Fiscal.Tela_Pai = Me
        _UC_Observacoes = Slider_Menu.Retorna_UserControl(Of UC_Operacoes_Observacoes)()
        _UC_Observacoes.Tela_Pai = Me

        DataContext = _Controlador

        ' The checker is created only after DataContext is set, so its first baseline sees the
        ' bound values.
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Grid_Host
        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' Enables every slider tab again, as done after a successful save.
    ''' </summary>
    Public Sub Libera_Menu()
        Slider_Menu.Habilita_Desabilita_Items(True)
    End Sub

    ''' <summary>
    ''' Async Sub, so callers cannot await it and only Carregando shows that it is still running.
    ''' Acha1 runs on a worker thread. When the record is not found, the reset is sent back to the
    ''' UI thread through the Dispatcher.
    ''' </summary>
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional ByVal Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        _Carregando = True

        Await Task.Run(Sub()
                           If Not Controlador.Acha1(Valor_Localizar, Usar_Ordem) Then
                               Dispatcher.BeginInvoke(
                                   Sub()
                                       ' A nonzero Procura_Codigo skips the reset and the
                                       ' not-found message, so the current row is kept.
                                       If Procura_Codigo = 0 Then
                                           Controlador.Nova_Linha()
                                           S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.",
                                                                            B_Novo)
                                       End If
                                   End Sub)
                           End If
                       End Sub)

        Dispatcher.Invoke(New Action(Sub()
                                         ' Internal operation types cannot be edited. After the
                                         ' message, B_Novo_Click starts a new record, asking first
                                         ' if there are unsaved edits.
                                         If S9_Ambiente.Ambiente.Movimento.Operacoes_Internas_Tipos.Contains(Controlador.Linha.Tipo) Then
                                             S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Não é possível alterar operações internas do Shop Control 9.",
                                                                              B_Voltar)
                                             B_Novo_Click()
                                         End If

                                         ' Any Valor_Localizar above zero sends focus to Nome on
                                         ' the first tab instead of Codigo.
                                         Setar_Foco(Valor_Localizar)
                                     End Sub))

        _Carregando = False
    End Sub

    ''' <summary>
    ''' Returns False when there is no parent yet or the user refuses to discard edits. With
    ''' Novo_Codigo 0 a fresh row is made while the checker is paused, the first tab is selected and
    ''' the other tabs are restricted. A nonzero Novo_Codigo keeps the current row and only
    ''' overwrites its code, and no new baseline is taken.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If _Tela_Pai Is Nothing Then Return False

        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Return False
        End If

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        B_Gravar.Ocultar_Gravado()

        Busca_Lateral.Limpar(True)

        _UC_Geral.Codigo.IsEnabled = True

        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            Controlador.Nova_Linha()
            Slider_Menu.SelectedIndex = 0
            Slider_Menu.Habilita_Desabilita_Items(Of UC_Operacoes_Geral)(False, Nothing)
        End If

        Controlador.Linha.Codigo = Novo_Codigo

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        ' With no Parent the screen is not in the tree yet, so the parent is asked to show it.
        If Me.Parent Is Nothing Then
            _Tela_Pai.Exibe_Tela_Edicao()
        End If

        _DChecker.Pausado = False

        If Novo_Codigo = 0 Then _DChecker.Start()

        ' Run last so the fiscal requirements are checked against the row as it now stands.
        Libera_Abas_Obrigatorias()

        Return True
    End Function

    ''' <summary>
    ''' Ignorar_Foco skips everything. On the first tab a known code (greater than 0) focuses Nome,
    ''' otherwise Codigo when editable and Nome when not. On any other tab focus just moves to the
    ''' next control.
    ''' </summary>
    Public Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub

        If Procura_Codigo > 0 Then
            If Slider_Menu.SelectedIndex = 0 Then
                Me._UC_Geral.Nome.Focus()
            Else
                Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            End If
        Else
            If Slider_Menu.SelectedIndex = 0 Then
                If Me._UC_Geral.Codigo.IsEnabled Then
                    _UC_Geral.Codigo.Focus()
                Else
                    _UC_Geral.Nome.Focus()
                End If
            Else
                Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Plays one of two storyboards taken from the screen's resources. FindResource throws if the
    ''' key is missing.
    ''' </summary>
    Public Sub Sobe_Desce_Inativo(ByVal Desce As Boolean)
        Dim storyBoard As System.Windows.Media.Animation.Storyboard
        If Desce Then
            storyBoard = DirectCast(Me.FindResource("Desce_Inativo"), System.Windows.Media.Animation.Storyboard)
        Else
            storyBoard = DirectCast(Me.FindResource("Sobe_Inativo"), System.Windows.Media.Animation.Storyboard)
        End If
        storyBoard.Begin()
    End Sub

    ''' <summary>
    ''' The fiscal requirements are refreshed first because the Fiscal tab decision reads them. Tabs
    ''' change only for new records (Ordem 0). Avancado is always enabled. Fiscal is enabled only
    ''' when Corporate is on and at least one model, series, scan-series or subseries requirement is
    ''' set. With Corporate off, Fiscal is disabled, and if it was the selected tab the slider moves
    ''' back to Geral.
    ''' </summary>
    Public Sub Libera_Abas_Obrigatorias()
        Controlador.Atualiza_Propriedades_Obrigatorias_Fiscal()


        If Controlador.Linha.Ordem = 0 Then
            Aba_Avancado.IsEnabled = True
            Aba_Fiscal.IsEnabled = If(S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate AndAlso (Controlador.Controlador_Configuracao.OBRIGA_MODELO_NOTA Or Controlador.Controlador_Configuracao.OBRIGA_SERIE_NOTA Or Controlador.Controlador_Configuracao.OBRIGA_SERIE_NOTA_SCAN Or Controlador.Controlador_Configuracao.OBRIGA_SUBSERIE_NOTA), True, False)
            If Aba_Fiscal.IsSelected AndAlso Aba_Fiscal.IsEnabled = False Then
                Slider_Menu.Seleciona_UserControl(CType(Aba_Geral.UserControl, UC_Operacoes_Geral))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overridable hook, called once from the first Loaded, that does nothing here.
    ''' </summary>
    Protected Overridable Sub Esconde_Campos_Fiscal()

    End Sub

    ''' <summary>
    ''' Writes a plain log entry under Configuracao_Sistema with this screen's origin, the current
    ''' row's Ordem and Nome, and the current branch's Ordem. Callers that delete pass the name
    ''' themselves, since it is read before the row is removed.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Configuracao_Sistema, Tela_Enum, Tipo, 0, Descricao, Controlador.Linha.Ordem, 0, Controlador.Linha.Nome, S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

End Class
