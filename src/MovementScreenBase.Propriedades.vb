' Exposes the movement screen's state as properties. Most are read-only wrappers over backing
' fields, or WithEvents references to the child controls that make up the screen. The binding
' properties raise PropertyChanged so WPF bindings re-read them. Several getters compute their
' value from Controlador_Movimento, so that controller must be assigned before those properties
' are read. Binding setters store a flag and then notify. The getter then combines that flag with
' controller data, which is why it must be re-read after each change.
Imports S9_Telas.Movimento_Notificacao
Imports S9_Ambiente.Enumerador
Imports System.Windows.Threading
Imports System.Windows.Data
Imports System.Windows.Markup
Imports S9_Telas.Cte_Entradas
Imports System.ComponentModel
Imports S9_Classes
Imports S9_Funcoes

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal

    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs Implements ITela_Movimento.Tela_Enum
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' Maps the controller's screen type to a name string. The eight listed types get fixed names,
    ''' mostly the plural "Saidas"/"Entradas" forms with their suffix. Any other value falls back to
    ''' the enum member's own name, so a new screen type still yields a name without a new Case.
    ''' </summary>
    Private ReadOnly Property Nome_Tela_Seguranca As String
        Get
            Select Case Controlador_Movimento.Tipo_Tela
                Case Movimento.Telas.Telas_Movimento.Saida
                    Return "Saidas"
                Case Movimento.Telas.Telas_Movimento.Saida_1
                    Return "Saidas_1"
                Case Movimento.Telas.Telas_Movimento.Saida_2
                    Return "Saidas_2"
                Case Movimento.Telas.Telas_Movimento.Saida_3
                    Return "Saidas_3"
                Case Movimento.Telas.Telas_Movimento.Entrada
                    Return "Entradas"
                Case Movimento.Telas.Telas_Movimento.Saida_ECF
                    Return "Saidas_ECF"
                Case Movimento.Telas.Telas_Movimento.Saida_PV
                    Return "Saidas_PV"
                Case Movimento.Telas.Telas_Movimento.Saida_NFCe
                    Return "Saidas_NFCe"
                Case Else
                    Return Controlador_Movimento.Tipo_Tela.ToString
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Overridable so derived screens can supply their own caption. The base caption carries the
    ''' F11 shortcut text.
    ''' </summary>
    Public Overridable ReadOnly Property Titulo_Botao_Busca As String
        Get
            Return "Buscar (F11)"
        End Get
    End Property


    Public Property Tela_Atalho As Tela_Movimento_Atalho Implements ITela_Movimento.Tela_Atalho
    ''' <summary>
    ''' The name passed must match the property name exactly. A misspelt name raises the event, but
    ''' no binding refreshes and no error is reported.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(ByVal Nome_Propriedade As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nome_Propriedade))
    End Sub ' Envia mudanca de propriedade para Tela.

    Public ReadOnly Property Editando As Boolean
        Get
            Return _Editando
        End Get
    End Property

    Public ReadOnly Property Tipo_Tela As Movimento.Telas.Telas_Movimento Implements ITela_Movimento.Tipo_Tela
        Get
            Return _Tipo_Tela
        End Get
    End Property

    Public ReadOnly Property Espera_Gravacao As Espera_Circular
        Get
            Return _Espera_Gravacao
        End Get
    End Property

#Region "ITela_Movimento"
    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in the partial class attach to this controller.
    ''' Assigning a new instance moves those handlers to it automatically.
    ''' </summary>
    Protected WithEvents _Controlador_Movimento As Classe_Movimento
    Public ReadOnly Property Controlador_Movimento As Classe_Movimento Implements ITela_Movimento.Controlador_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property
    Protected WithEvents _Permissoes_Email As S9_Classes.Permissoes_Email
    Public ReadOnly Property Permissoes_Email As S9_Classes.Permissoes_Email Implements ITela_Movimento.Permissoes_Email
        Get
            Return _Permissoes_Email
        End Get
    End Property

#End Region

#Region "ITela_Movimento_Opcionais"
    Protected WithEvents _UC_Movimento_Inicio As MovimentoInicioControl
    Public ReadOnly Property UC_Movimento_Inicio As MovimentoInicioControl
        Get
            Return _UC_Movimento_Inicio
        End Get
    End Property

    Protected WithEvents _UC_Movimento_Prod_Serv As UC_Movimento_Prod_Serv

    Protected WithEvents _UC_Troca_Simplificada As Tela_Troca_Simplificada
    Public ReadOnly Property UC_Troca_Simplificada As Tela_Troca_Simplificada
        Get
            Return _UC_Troca_Simplificada
        End Get
    End Property

    Protected WithEvents _UC_Recebimento_Pagamento As ReceiptPaymentScreen
    Public ReadOnly Property UC_Recebimento_Pagamento As ReceiptPaymentScreen
        Get
            Return _UC_Recebimento_Pagamento
        End Get
    End Property

#End Region

#Region "Propriedades Controle Tela"
    ''' <summary>
    ''' Readable by anyone through the interface, but only this class and its subclasses can change
    ''' it. The setter raises no PropertyChanged, so bindings to it do not refresh on their own.
    ''' </summary>
    Public Property Buscando_Movimento As Boolean Implements ITela_Movimento.Buscando_Movimento
        Get
            Return _Buscando_Movimento
        End Get
        Protected Set(value As Boolean)
            _Buscando_Movimento = value
        End Set
    End Property
    Protected WithEvents _Tela_Atalhos_Troca As Tela_Movimento_Atalho_Troca


    Protected WithEvents _UC_Troca_Operacao As OperationSwapControl
    Protected WithEvents _UC_Troca_Cli_For As CustomerSwapControl
    Protected WithEvents _UC_Troca_Vendedor As UC_Movimento_Troca_Vendedor
    Protected WithEvents _UC_Troca_Tabela_Preco As UC_Movimento_Troca_Tabela
    Protected WithEvents _UC_Troca_Modelo_Nota As UC_Movimento_Troca_Modelo_Nota
    Protected WithEvents _UC_Troca_Indicador_Presencial As UC_Movimento_Troca_Presencial
    Protected WithEvents _UC_Edita_Cli_For As UC_Edita_Cli_For
    Protected WithEvents _UC_Totais As UC_Movimento_Totais
    ''' <summary>
    ''' Discount and surcharge share one control type but are kept as two separate fields, so each
    ''' has its own instance and event handlers.
    ''' </summary>
    Protected WithEvents _UC_Desconto As UC_Movimento_Descontos_Acrescimos
    Protected WithEvents _UC_Acrescimo As UC_Movimento_Descontos_Acrescimos
    Protected WithEvents _UC_Endereco_Entrega As DeliveryAddressView
    Protected WithEvents _UC_Frete_Entrada As FreteEntradaControl
    Protected WithEvents _Tela_Observacao As UC_Movimento_Obs
    Protected WithEvents _UC_Observacoes_Carne As ObservacoesCarneControl

    Protected WithEvents _Tela_Digita_Grade As Tela_Digita_Grade

    Protected WithEvents _Tela_Dados_NFSe As Tela_Movimento_Dados_NFSe
    Protected WithEvents _Tela_Despesas_Acessorias As Tela_Movimento_Despesas_Acessorias
#End Region

    Public ReadOnly Property Detalhe_Prod_Serv As MovimentoDetalhesProduto
        Get
            Return _Detalhe_Prod_Serv
        End Get
    End Property


    ''' <summary>
    ''' The setter raises no notification, so bound UI will not react if this changes after loading.
    ''' </summary>
    Public Overridable Property Usar_Tela_Inicio As Boolean
        Get
            Return _Usar_Tela_Inicio
        End Get
        Set(value As Boolean)
            _Usar_Tela_Inicio = value
        End Set
    End Property

    Public ReadOnly Property Tela_Movimento_Erro_Troca_Operacao As TrocaOperacaoErroTela
        Get
            Return _Tela_Movimento_Erro_Troca_Operacao
        End Get
    End Property

#Region "Propriedades Binding"

    Public Property Animando_Menu_Superior As Boolean
        Get
            Return _Animando_Menu_Superior
        End Get
        Set(value As Boolean)
            _Animando_Menu_Superior = value
            ' Raises the event directly instead of through Envia_Propriedade_Alterada; the effect
            ' is the same.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Animando_Menu_Superior"))
        End Set
    End Property

    Public Property Exibir_Detalhes_Cli_For As Boolean
        Get
            ' The stored flag is tested first, so when it is False the controller is never
            ' touched. After that, a customer/supplier controller must exist and its line's Ordem
            ' must not be 0. For a Saida movement the result is True if any of open reservations,
            ' open orders or overdue accounts is above zero. For example, counts of 0, 2 and 0
            ' give True. For other movement types the controller's Pedidos_Abertos value is
            ' returned as is.
            If _Exibir_Detalhes_Cli_For AndAlso Controlador_Movimento.Controlador_Cli_For IsNot Nothing AndAlso Not (Controlador_Movimento.Controlador_Cli_For.Linha.Ordem = 0) Then
                If Controlador_Movimento.Entrada_Saida_Enum = Movimento.Tipo_Movimento.Saida Then
                    Return (Controlador_Movimento.Controlador_Cli_For.Reservas_Abertas > 0 Or Controlador_Movimento.Controlador_Cli_For.Encomendas_Abertas > 0 Or Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas > 0)
                Else
                    Return Controlador_Movimento.Controlador_Cli_For.Pedidos_Abertos
                End If
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            _Exibir_Detalhes_Cli_For = value
            Envia_Propriedade_Alterada("Exibir_Detalhes_Cli_For")
            ' Also notifies Exibir_Aviso_Contas_Atrasadas, so bindings on that property re-read
            ' when this flag changes.
            Envia_Propriedade_Alterada("Exibir_Aviso_Contas_Atrasadas")
        End Set
    End Property

    Public Property Exibir_Detalhes_Operacao As Boolean
        Get
            ' True only when both the local flag and the operations controller's Exibir_Detalhes
            ' are True. OrElse skips the controller when the flag is False. A change to the
            ' controller's value alone raises no notification here, so the UI updates only when
            ' this setter runs.
            If Not _Exibir_Detalhes_Operacao OrElse Not Controlador_Movimento.Controlador_Operacoes.Exibir_Detalhes Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(value As Boolean)
            _Exibir_Detalhes_Operacao = value
            Envia_Propriedade_Alterada("Exibir_Detalhes_Operacao")
        End Set
    End Property

    Public Property Exibir_Custo As Boolean
        Get
            Return _Exibir_Custo
        End Get
        Set(value As Boolean)
            ' A plain flag with no derived logic. The getter returns exactly what was last set,
            ' and each set notifies bindings.
            _Exibir_Custo = value
            Envia_Propriedade_Alterada("Exibir_Custo")
        End Set
    End Property

#End Region


End Class
