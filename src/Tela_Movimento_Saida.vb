' Partial WPF screen for outgoing movements that extends MovementScreenBase and implements
' ITEF_Envio_Nota. The constructors set the log origin and header title from the screen type, then
' hide note-emission combos and the sequence panel depending on the environment and configuration.
' The base class gets its controller from Instancia_Controlador and reports the new instance back
' through Instanciou_Controlador_Movimento. At that point this screen subscribes to configuration
' and permission events and sets itself as the controller's TEF_Envio_Nota. Permission and
' function validations both end by refreshing receipt-field access on the UI thread, and factory
' overrides supply the sale-specific sub-screens.
Imports S9_Ambiente
Imports System.Windows
Imports S9_Classes.TEF_Envio_Transacao
Imports System.Windows.Threading
Imports S9_Classes
Imports S9_Controles
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements ITEF_Envio_Nota

    Private _Tela_Busca_Simples As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, S9_Classes.Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)

    Private _Carregou_Handler_Desefetivacao As Boolean = False

    Private _Tela_Saidas_Configuracoes As Tela_Saidas_Configuracoes

    Private WithEvents _DChecker_Dados_Nota_Consumidor As S9_DirtyChecker.DirtyChecker

    ''' <summary>
    ''' Retorna o usercontrol de ítens e serviços com as funções de apresentação dos produtos de saída
    ''' </summary>
    Public Shadows ReadOnly Property UC_Movimento_Prod_Serv As UC_Movimento_Prod_Serv_Saida
        Get
            ' Shadows the base member so callers get the field typed as the outgoing user control.
            Return _UC_Movimento_Prod_Serv
        End Get
    End Property

    Public Overrides ReadOnly Property Titulo_Recebimento_Pagamento As String
        Get
            Return "Recebimento"
        End Get
    End Property

    ''' <summary>
    ''' Retorna o UserControl de ínicio com funções necessárias para os movimentos de saída
    ''' </summary>
    Public Shadows ReadOnly Property UC_Movimento_Inicio As UC_Movimento_Inicio_Saida
        Get
            Return _UC_Movimento_Inicio
        End Get
    End Property

    ''' <summary>
    ''' Retorna o Controlador_Movimento como Get Dados
    ''' </summary>
    Public Shadows ReadOnly Property Controlador_Movimento As S9_Classes.Classe_Movimento_Saida_Tela_Saida
        Get
            Return _Controlador_Movimento
        End Get
    End Property


    ''' <summary>
    ''' Retorna se deve avisar o cliente sobre contas em atraso
    ''' </summary>
    Public ReadOnly Property Exibir_Aviso_Contas_Atrasadas As Boolean
        Get
            ' True only when the configuration flag is on and the client has at least one overdue
            ' account. With the flag on and Contas_Atrasadas = 0 it returns False, and AndAlso
            ' skips reading Controlador_Cli_For entirely when the flag is off.
            Return Controlador_Movimento.Configuracoes_Movimento.DIGITAR_CLIENTE_EXIBIR_CONTAS_ATRASO AndAlso Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas > 0
        End Get
    End Property

    Public Sub New()
        ' Default construction always shows the start screen.
        MyClass.New(True)
    End Sub

    Public Sub New(ByVal Usar_Tela_Inicio As Boolean)
        MyClass.New(Usar_Tela_Inicio, S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Movimento_Saida)
        Inicializacao()
    End Sub

    Public Sub New(Usar_Tela_Inicio As Boolean, Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento)

        MyBase.New(Usar_Tela_Inicio, Tipo_Tela)

        Dim Nome_saida As String = ""

        ' Each screen type picks a log origin and a header title. For the numbered outgoing
        ' screens the title is the branch's configured name, with a fixed default when that name
        ' is blank. Movimento_Saida reads the same Nome_Saidas_1 setting as TELA_1 but falls back
        ' to "Saídas".
        Select Case Tipo_Tela
            Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Movimento_Saida
                _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Saidas
                Nome_saida = If(String.IsNullOrWhiteSpace(Ambiente.Filial_Atual.Instancia.Nome_Saidas_1), "Saídas", Ambiente.Filial_Atual.Instancia.Nome_Saidas_1)

            Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Movimento_Venda_Rapida
                _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.SerVendaRapida
                Nome_saida = If(String.IsNullOrWhiteSpace(Ambiente.Filial_Atual.Instancia.Nome_Venda_Rapida), "Venda Rápida", Ambiente.Filial_Atual.Instancia.Nome_Venda_Rapida)

            Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Movimento_Saida_TELA_1
                _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Saidas_1
                Nome_saida = If(String.IsNullOrWhiteSpace(Ambiente.Filial_Atual.Instancia.Nome_Saidas_1), "Saídas 1", Ambiente.Filial_Atual.Instancia.Nome_Saidas_1)

            Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Movimento_Saida_TELA_2
                _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Saidas_2
                Nome_saida = If(String.IsNullOrWhiteSpace(Ambiente.Filial_Atual.Instancia.Nome_Saidas_2), "Saídas 2", Ambiente.Filial_Atual.Instancia.Nome_Saidas_2)

            Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Movimento_Saida_TELA_3
                _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Saidas_3
                Nome_saida = If(String.IsNullOrWhiteSpace(Ambiente.Filial_Atual.Instancia.Nome_Saidas_3), "Saídas 3", Ambiente.Filial_Atual.Instancia.Nome_Saidas_3)

            ' Room reservation types set only the log origin, so Nome_saida stays empty and the
            ' header text is left untouched. Any type not listed keeps whatever _Tela_Enum the
            ' base assigned.
            Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Reserva_Quarto_Checkout
                _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Reserva_Quarto_Checkout

            Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Reserva_Quarto_Suite

                _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Reserva_Quarto_Suite

        End Select

        If Not String.IsNullOrEmpty(Nome_saida) Then
            Cab_Nome.Text = Nome_saida
        End If

        Inicializacao()

    End Sub


    Private Sub Inicializacao()
        'Indica como invisível os elementos de emissão de notas, pois não faz sentido eles estar em uma base de cliente
        If Ambiente.Banco_Dados.Base_OffLine Then
            ' Acha_Ordem1 loads the row whose Modulos bit mask decides below which note combos are
            ' visible.
            Dim Controlador_Geral As New S9_Classes.Classe_Geral
            Controlador_Geral.Acha_Ordem1()

            ' The test is true only when every bit of the module code is present in Modulos. For a
            ' code of 4, Modulos 6 gives 6 And 4 = 4, so the combo stays visible, while Modulos 3
            ' gives 0.
            Combo_NFe.SetVisibilidade_Atual((CInt(Enumerador.Sync.Modulos_Sync.NFe.Ler_Codigo()) And Controlador_Geral.Linha.Modulos) = CInt(Enumerador.Sync.Modulos_Sync.NFe.Ler_Codigo()), Visibility.Collapsed, Nothing)
            Combo_NFCe.SetVisibilidade_Atual((CInt(Enumerador.Sync.Modulos_Sync.NFCe.Ler_Codigo()) And Controlador_Geral.Linha.Modulos) = CInt(Enumerador.Sync.Modulos_Sync.NFCe.Ler_Codigo()), Visibility.Collapsed, Nothing)

        End If

        ' The sequence panel is only collapsed here, never shown again, so enabling the setting
        ' later needs a new screen.
        If Not Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_CABECALHO_SEQUENCIA Then
            StackPanel_Sequencia.Visibility = Visibility.Collapsed
        End If
    End Sub

    Protected Overrides Function Instancia_Controlador() As S9_Classes.Classe_Movimento

        ' The controller is built with this screen's _Tipo_Tela so it matches the log origin
        ' chosen in the constructor.
        Return New S9_Classes.Classe_Movimento_Saida_Tela_Saida(False, _Tipo_Tela)

    End Function

    Protected Overrides Sub Instanciou_Controlador_Movimento(ByVal Controlador As S9_Classes.Classe_Movimento)
        ' The base runs first, then this screen attaches its handlers and registers itself. Each
        ' call adds the handlers again, so a second call with the same controller would fire them
        ' twice.
        MyBase.Instanciou_Controlador_Movimento(Controlador)
        AddHandler Controlador_Movimento.Configuracoes_Carregadas, AddressOf Controlador_Configuracoes_Carregadas
        AddHandler Controlador_Movimento.Permissoes_Movimento.Permissoes_Recarregadas, AddressOf Verificar_Permissao_Acesso_Formas_Pagamento
        Controlador_Movimento.TEF_Envio_Nota = Me
    End Sub

    Protected Overrides Sub Carregar_Handlers_Controlador_Movimento()
        MyBase.Carregar_Handlers_Controlador_Movimento()
        ' Repeats the TEF registration whenever the base reloads its handlers, so the controller
        ' keeps pointing at this screen.
        Controlador_Movimento.TEF_Envio_Nota = Me
    End Sub

    Private Sub Verificar_Permissao_Acesso_Formas_Pagamento()
        ' Invoke marshals UpdateReceiptFieldsAccess to the UI thread and blocks the caller until
        ' it finishes. This lets permission-reload events raised off the UI thread update
        ' controls.
        Dispatcher.Invoke(New Action(AddressOf UpdateReceiptFieldsAccess))
    End Sub

    Protected Overrides Sub Validar_Permissao_Especifica(ByVal e As S9_Classes.Permissoes_Movimento_Validar_EventArgs)
        ' Base validation runs before receipt access is recalculated, so the refresh sees its
        ' outcome.
        MyBase.Validar_Permissao_Especifica(e)
        Verificar_Permissao_Acesso_Formas_Pagamento()
    End Sub

    Protected Overrides Sub Validar_Funcao_Especifica(ByVal e As S9_Classes.Funcao_Movimento_Validar_EventArgs)
        ' Same order as permission validation: base check first, then the receipt-field refresh.
        MyBase.Validar_Funcao_Especifica(e)
        Verificar_Permissao_Acesso_Formas_Pagamento()
    End Sub

    Protected Overrides Function Instancia_Tela_Fila_De_Funcionarios(Controlador As S9_Classes.Classe_Movimento) As Tela_Fila_De_Funcionarios
        ' Passes this screen, not the controller argument, to the staff-queue screen.
        Return New Tela_Fila_De_Funcionarios_Movimento(Me)
    End Function

    Protected Overrides Function Instancia_Troca_Vendedor(Tela_Pai As MovementScreenBase, Tipo As S9_Telas.UC_Movimento_Troca_Vendedor.Tipo_Vendedor) As S9_Telas.UC_Movimento_Troca_Vendedor
        Return New UC_Movimento_Troca_Vendedor(Tela_Pai, Tipo)
    End Function

    Protected Overrides Function Instanciar_Tela_Movimento_Erro_Troca_Operacao(Tela_Pai As MovementScreenBase, Erros As List(Of S9_Classes.Classe_Movimento.Erro_Troca_Operacao)) As TrocaOperacaoErroTela
        Return New TrocaOperacaoErroTela(Tela_Pai, Erros)
    End Function

    Protected Overrides Function Instanciar_Tela_Documentos() As DocumentRegistrationScreen
        ' The document screen gets the outgoing controller so it can work with this movement's
        ' data.
        Dim Tela As New S9_Telas.Tela_Documentos_Cadastro_Tela_Saida(Controlador_Movimento)
        Return Tela
    End Function


End Class
