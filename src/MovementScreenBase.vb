' Abstract base for docked movement screens (entries and exits), which derived screens complete.
' It holds the screen's state flags, the detail panels and process-wide timing fields, and exposes
' PropertyChanged for bindings. Every sub-screen and swap control comes from a MustOverride
' factory, so each concrete screen supplies its own subclasses while the base keeps the shared
' flow. Logging runs through Grava_Log_V2, which passes the text through Controlador_Movimento
' when one exists and picks the entries or exits log screen from the movement's kind.
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Recursos
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioButtonsToolBar
Imports GrapeCity.ActiveReports

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal

#Region "Variaveis de controle"


    ''' <summary>
    ''' Private flags like this one are reachable from the other partial parts of this class but not
    ''' from derived screens, which have to go through members of this class.
    ''' </summary>
    Private _Chamou_Tela As Boolean
    Protected _Exibir_Endereco_Completo_Dados_Cliente_Balcao As Boolean

    Protected _Tela_Enum As Enumerador.Tela_Origem_Logs
    ''' <summary>
    ''' Shared, so one pair of values serves every instance of every derived screen; two open
    ''' movement screens overwrite each other's values.
    ''' </summary>
    Public Shared Momento_Inicio As Integer
    Public Shared Momento_Fim As Integer

    ''' <summary>
    ''' Implements INotifyPropertyChanged so WPF bindings can subscribe; raising it with a property
    ''' name makes bound controls re-read that property.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Ação que será chamada após o recebimento de um movimento. 
    ''' Essa propriedade será definida apenas para controlar funcionalidades mais específicas em que a tela é chamada
    ''' </summary>
    Protected Acao_Apos_Ticket As S9_Funcoes.Dialogo.CallBack_Opcional
    ''' <summary>
    ''' Abertura de movimento pedido pelo menu de funções administrativas - Tela de inicio
    ''' Usado para controlar o vendedor padrão ao recarrergar 
    ''' </summary>
    Protected _Ordem_Vendedor_Inicial As Integer

    Private _Editando As Boolean
    Private _Buscando_Foto_Cli_For As Boolean
    Protected _Animacao_Tamanho As DoubleAnimation
    Protected _Mostrar_Confirmacao As Boolean
    Protected _Aba_Atual As Abas_Movimento

    ''' <summary>
    ''' Protected so derived screens can read and set which movement screen kind they are.
    ''' </summary>
    Protected _Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento

    Private _Espera_Gravacao As Espera_Circular

    '------------- Variável para controlar quando o processo de gravação e/ou estoque ja foi iniciado
    Protected _Iniciado_Receber As Boolean
    Protected _Iniciado_Gravacao As Boolean
    Protected _Iniciado_Estoque As Boolean

#End Region

#Region "Telas Acopladas"




    Private _Buscando_Movimento As Boolean
#Region "Trocas de Componentes"

    '------------- Telas de Desconto
    '-----------------------------------------------------------------------------------


#End Region

    ''' <summary>
    ''' Each detail panel is protected so subclasses can reach the control, while its paired
    ''' Exibindo flag stays private to this class.
    ''' </summary>
    Protected _Detalhe_Resumo As UC_Movimento_Detalhes_Resumo
    Private _Exibindo_Resumo As Boolean
    Protected _Detalhe_Cliente As UC_Movimento_Detalhes_Cliente
    Private _Exibindo_Cliente As Boolean
    Protected _Detalhe_Prod_Serv As MovimentoDetalhesProduto
    Private _Exibindo_Prod_Serv As Boolean

    Private _Usar_Tela_Inicio As Boolean
    ''' <summary>
    ''' Has the same type that Instanciar_Tela_Movimento_Erro_Troca_Operacao returns.
    ''' </summary>
    Private _Tela_Movimento_Erro_Troca_Operacao As TrocaOperacaoErroTela

#End Region

#Region "Variáveis de Controle"

    Private _Animando_Menu_Superior As Boolean
    ''' <summary>
    ''' A Double field, so it reads 0 until a height is stored in it.
    ''' </summary>
    Private _Altura_Anterior_Faixa_Grande As Double

    Private _Exibir_Detalhes_Cli_For As Boolean
    Private _Exibir_Detalhes_Operacao As Boolean
    Private _Exibir_Custo As Boolean

    ''' <summary>
    ''' Despite its name this is a List, so lookups are linear and the same element can appear more
    ''' than once; it is Nothing until something creates it.
    ''' </summary>
    Private _Dicionario_Elementos As List(Of System.Windows.FrameworkElement)

#End Region

#Region "Elementos de Layout"


#Region "Principal"


#Region "Sequencia de Movimento"
#End Region



#End Region

#Region "Controles de Interface"

#Region "Menu Superior"
#Region "Parte Esquerda Principal"


#Region "Saídas"

#Region "Cliente"
#End Region

#Region "Operação"
#End Region

#Region "Indicador de Presencial"

#End Region

#Region "Tabela Preços"

#End Region


#Region "Grids de Detalhe"
    'Operação


    'Tabela de Preços

    'Cliente
#End Region

#End Region

#Region "Botões e Campos Comuns das seções de saídas e entradas"

#Region "Observações"
#End Region

#Region "Vendedor 1"
#End Region

#Region "Vendedor 2"
#End Region
#Region "Comissionado"
#End Region
#End Region

#Region "Entradas"

#End Region

#Region "Valor Limite de Crédito"

#End Region

#Region "Produtos/ServiÇos/Recebimento/Pagamento"





#End Region


#End Region


#Region "Menu Inferior"



#Region "Impressão"

#End Region

#Region "Email"

#End Region


#Region "Descontos"

#End Region


#Region "Importação de XML"

#End Region

#Region "Observação Fiscal"
#End Region

#Region "Exportação"

#End Region

#Region "Pedido de Venda e Compra"

#End Region

#Region "Calculo de Custo de Venda"
#End Region

#Region "Carnê com Código de Barras"
#End Region

#Region "Abas de Copiar da Saída"
#End Region

#Region "Orçamento"
#End Region

#Region "Transferência"

#End Region


#Region "Menu Caixa"
#End Region

#Region "Produtos e Serviços"

#End Region


#Region "Troca Atalhos"
#End Region

#End Region


#Region "Fiscal"

    '---------- Exportar XML -----------
    '-----------------------------------

    '---------- Exportar XML -----------

    '---------- Exportar XML -----------


#Region "Botões para Tickets"


#Region "Documentos"
#End Region

#End Region
#End Region

#End Region

#End Region

#Region "Tela Movimento Ativa"
#End Region

#End Region

#Region "Membros Abstratos"

    ''' <summary>
    ''' Each concrete screen supplies this text; it is read-only from outside.
    ''' </summary>
    Public MustOverride ReadOnly Property Titulo_Recebimento_Pagamento As String

    ''' <summary>
    ''' Factory members: each concrete screen returns its own subclass of these controls, so the
    ''' base builds sub-screens without referring to concrete types.
    ''' </summary>
    Protected MustOverride Function Instanciar_Permissoes_Email() As S9_Classes.Permissoes_Email
    Protected MustOverride Function Instanciar_UC_Movimento_Prod_Serv() As UC_Movimento_Prod_Serv
    Protected MustOverride Function Instanciar_UC_Movimento_Recebimento_Pagamento(Ordem_Caixa As Integer) As ReceiptPaymentScreen
    Protected MustOverride Function Instanciar_Tela_Digita_Grade() As Tela_Digita_Grade
    Protected MustOverride Function Instanciar_Tela_Dados_NFSe() As Tela_Movimento_Dados_NFSe
    Protected MustOverride Function Instanciar_Tela_Despesas_Acessoarias() As Tela_Movimento_Despesas_Acessorias
    Protected MustOverride Function Instanciar_Tela_Descontos() As UC_Movimento_Descontos_Acrescimos
    ''' <summary>
    ''' Receives the parent screen so the start control can call back into it, plus the initial
    ''' operation, client (a Long, unlike the other Integer keys), sellers, table, commissioned
    ''' person, note model and presence indicator.
    ''' </summary>
    Protected MustOverride Function Instanciar_Tela_Inicio(Tela_Pai As MovementScreenBase, Ordem_Operacao_Inicial As Integer, Ordem_Cliente_Inicial As Long, Ordem_Vendedor_Inicial As Integer, Ordem_Tabela_Inicial As Integer, Ordem_Vendedor2_Inicial As Integer, Ordem_Comissionado_Inicial As Integer, Codigo_Modelo_Nota As String, Codigo_Indicador_Presencial As String) As MovimentoInicioControl
    Protected MustOverride Function Instancia_Controlador() As S9_Classes.Classe_Movimento
    Protected MustOverride Function Instanciar_Tela_Busca(Controlador_Busca As S9_Classes.Classe_Movimento, Permite_Checkout As Boolean) As MovementSearchScreen
    ''' <summary>
    ''' Receives the list of swap errors that the new screen is to show, along with the parent
    ''' screen.
    ''' </summary>
    Protected MustOverride Function Instanciar_Tela_Movimento_Erro_Troca_Operacao(Tela_Pai As MovementScreenBase, Erros As List(Of S9_Classes.Classe_Movimento.Erro_Troca_Operacao)) As TrocaOperacaoErroTela
    Protected MustOverride Function Instanciar_Tela_Documentos() As DocumentRegistrationScreen
    Protected MustOverride Function Instancia_Troca_Operacao() As OperationSwapControl
    Protected MustOverride Function Instancia_Troca_Modelo_Nota() As UC_Movimento_Troca_Modelo_Nota
    Protected MustOverride Function Instancia_Troca_Indicador_Presencial() As UC_Movimento_Troca_Presencial
    Protected MustOverride Function Instancia_Troca_Tabela() As UC_Movimento_Troca_Tabela
    ''' <summary>
    ''' Representa_Comissionado defaults to False, so callers that omit it get the plain
    ''' client/supplier swap control.
    ''' </summary>
    Protected MustOverride Function Instancia_Troca_Cli_For(Optional Representa_Comissionado As Boolean = False) As CustomerSwapControl
    ''' <summary>
    ''' The seller kind tells one control type which seller slot it serves; the parent screen is
    ''' passed for callbacks.
    ''' </summary>
    Protected MustOverride Function Instancia_Troca_Vendedor(Tela_Pai As MovementScreenBase, Tipo As UC_Movimento_Troca_Vendedor.Tipo_Vendedor) As UC_Movimento_Troca_Vendedor
    Protected MustOverride Function Instancia_Tela_Fila_De_Funcionarios(Controlador As S9_Classes.Classe_Movimento) As Tela_Fila_De_Funcionarios

    ''' <summary>
    ''' Public MustOverride members with Implements clauses satisfy the interface directly, so
    ''' interface callers always reach the concrete screen's override.
    ''' </summary>
    Public MustOverride Sub Buscar_Movimento(Container_Raiz As System.Windows.Controls.Grid, Container_Desabilitar As System.Windows.Controls.Grid, Retorno_Foco As System.Windows.Controls.Control, Controlador As S9_Classes.Classe_Movimento, Exibir_Grid_Prod_Serv As Boolean, Optional Permite_Salvar_Filtros As Boolean = True) Implements ITela_Movimento.Buscar_Movimento
    Protected MustOverride Sub Buscar_Movimento_Tipo_Inverso()
    ''' <summary>
    ''' Returns whether a swap of the given kind is allowed at this point; Retorno_Foco is the
    ''' control that gets focus back when it is not.
    ''' </summary>
    Protected MustOverride Function Validar_Momento_Troca(Tipo_Troca As MovementScreenBase.Tipo_Troca, Retorno_Foco As System.Windows.Controls.Control) As Boolean
    Public MustOverride Sub Chama_Tela_Configuracoes(Container_Raiz As System.Windows.Controls.Grid, Container_Desabilitar As System.Windows.Controls.Grid) Implements ITela_Movimento.Chama_Tela_Configuracoes
    Public MustOverride Function Permite_Busca() As Boolean Implements ITela_Movimento.Permite_Busca
    Public MustOverride Sub Atribui_Cli_For_Tela_Inicio(Cli_For As S9_Classe_Dados.Cli_For)
    ''' <summary>
    ''' Hook for a derived screen to wire its controllers into a receipt/payment screen.
    ''' </summary>
    Protected MustOverride Sub Configurar_Controladores_UC_Recebimento_Pagamento(Tela As ReceiptPaymentScreen)

#End Region

#Region "Log e conexão"

    ''' <summary>
    ''' Writes an action of the screen to the log of the movements, under the entries' or the
    ''' exits' screen. Com_Entrada_Saida and Com_Sequencia add the movement's kind and its
    ''' sequence to the text (Classe_Movimento.Texto_Log).
    ''' </summary>
    Public Sub Grava_Log_V2(Acao As Global.System.Enum, Texto As String, Optional Com_Entrada_Saida As Boolean = False, Optional Com_Sequencia As Boolean = False)
        ' With no controller the text is logged unchanged; otherwise it always passes through
        ' Texto_Log, even when both flags are False.
        If Controlador_Movimento IsNot Nothing Then Texto = Controlador_Movimento.Texto_Log(Texto, Com_Entrada_Saida, Com_Sequencia)
        ' The module is always Movimento; only the screen varies, and it comes from Tela_Log.
        S9_Classe_Dados.Util.Log.Log.EscreverAsync(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimento, Tela_Log, Acao, Texto)
    End Sub

    Private ReadOnly Property Tela_Log As S9_Classe_Dados.Util.Log.[Enum].Telas
        Get
            ' Entradas only when a controller exists and its kind is Entrada; a Nothing controller
            ' or any other kind falls through to Movimento_Saida, so an entry screen logged before
            ' its controller is set is filed under exits.
            If Controlador_Movimento IsNot Nothing AndAlso Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada Then Return S9_Classe_Dados.Util.Log.[Enum].Telas.Entradas
            Return S9_Classe_Dados.Util.Log.[Enum].Telas.Movimento_Saida
        End Get
    End Property

    ''' <summary>
    ''' Switches the screen to the offline base when the main one fails: the fiscal screens do it
    ''' (they override this); the others keep the main connection.
    ''' </summary>
    Protected Overridable Sub Verifica_Conexao_Base_Dados()
    End Sub

    ''' <summary>
    ''' Protected Boolean that defaults to False until a derived screen or another part of this
    ''' class sets it.
    ''' </summary>
    Protected Retorna_Se_Tem_Alteracao_Dirty As Boolean

#End Region

End Class
