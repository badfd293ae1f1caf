' Holds the state of a WPF sale screen built around a movement controller (Classe_Movimento). It
' keeps WithEvents references to the sub-controls the screen can place in its grids, and exposes
' them and the controller through ITela_Movimento and related interfaces. Display flags are
' derived from the controller's data and announced through PropertyChanged so bindings re-read
' them. Getters such as Exibir_Detalhes_Cli_For, Nome_Tela_Seguranca and
' Permite_Alterar_Caixa_Padrao read Controlador_Movimento, so the controller must be assigned
' before they are evaluated.
Imports System.ComponentModel

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal, S9_Classes.ITEF_Envio_Nota

#Region "Enumerador"
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs Implements ITela_Movimento.Tela_Enum
        Get
            Return _Tela_Enum
        End Get
    End Property

#End Region

#Region "Tela_Atalho"
    Public Property Tela_Atalho As Tela_Movimento_Atalho Implements ITela_Movimento.Tela_Atalho

#End Region

#Region "Visible"


#End Region

#Region "Editando"
    ''' <summary>
    ''' Define se a Tela está Editando algum campo
    ''' </summary>
    Public ReadOnly Property Editando As Boolean
        Get
            Return _Editando
        End Get
    End Property

#End Region

#Region "Eventos"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Declaração de Componentes"

#Region "Permissões Email"
    Protected WithEvents _Permissoes_Email As S9_Classes.Permissoes_Email

    Public ReadOnly Property Permissoes_Email As S9_Classes.Permissoes_Email Implements ITela_Movimento.Permissoes_Email
        Get
            Return _Permissoes_Email
        End Get
    End Property

#End Region

#Region "Buscando Movimento"
    ''' <summary>
    ''' The setter is Protected, so only this class and its derived classes can mark the screen as
    ''' busy loading a movement; other code can only read the flag.
    ''' </summary>
    Public Property Buscando_Movimento As Boolean Implements ITela_Movimento.Buscando_Movimento
        Get
            Return _Buscando_Movimento
        End Get
        Protected Set(value As Boolean)
            _Buscando_Movimento = value
        End Set
    End Property

    Private _Buscando_Movimento As Boolean

#End Region

#Region "Tela"


    Private ReadOnly Property Nome_Tela_Seguranca As String
        Get
            ' Gives the name used for this screen in security checks. For example, Saida_Completa
            ' and Pre_Venda both give "Saidas", Venda_Ecf gives "Saidas_ECF", and any other kind
            ' gives its own enum member name through ToString.
            Select Case Controlador_Movimento.Tipo_Tela
                Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Saida_Servico,
                    S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Saida_Completa,
                    S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Pre_Venda,
                    S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Pedido_Venda_Servicos

                    Return "Saidas"

                Case S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Venda_Ecf
                    Return "Saidas_ECF"

                Case Else
                    Return Controlador_Movimento.Tipo_Tela.ToString

            End Select

        End Get
    End Property

    Public ReadOnly Property Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento Implements ITela_Movimento.Tipo_Tela
        Get
            Return _Tipo_Tela
        End Get
    End Property

    Public ReadOnly Property Espera_Gravacao As S9_Funcoes.Espera_Circular

#End Region

#Region "Controlador Movimento"
    Protected WithEvents _Controlador_Movimento As S9_Classes.Classe_Movimento

    Public ReadOnly Property Controlador_Movimento As S9_Classes.Classe_Movimento Implements ITela_Movimento.Controlador_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    ''' <summary>
    ''' Returns the same controller object under a more specific type. The conversion is checked at
    ''' run time, so this succeeds only when the controller really is a
    ''' Classe_Movimento_Saida_Tela_Saida.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento_Tela_Saida As S9_Classes.Classe_Movimento_Saida_Tela_Saida
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    ''' <summary>
    ''' Same object as Controlador_Movimento, converted at run time to the special exit type; it
    ''' succeeds only when the controller is of that type.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento_Tela_Saida_Especial As S9_Classes.Classe_Movimento_Saida_Tela_Saida_Especial
        Get
            Return _Controlador_Movimento
        End Get
    End Property
#End Region

#Region "UC Movimento Prod Serv Cabecalho"
    Protected WithEvents _UC_Movimento_Prod_Serv_Cabecalho As UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv
#End Region

#Region "UC Movimento Inicio"
    Protected WithEvents _UC_Movimento_Inicio As UC_Movimento_Layout_Mercado_Inicial

    Public ReadOnly Property UC_Movimento_Inicio As UC_Movimento_Layout_Mercado_Inicial
        Get
            Return _UC_Movimento_Inicio
        End Get
    End Property
#End Region

#Region "Atalhos Troca"
    Protected WithEvents _Tela_Atalhos_Troca As Tela_Movimento_Atalho_Troca

#End Region

#Region "Troca Operacao"

    Protected WithEvents _UC_Troca_Operacao As OperationSwapControl
#End Region

#Region "UC Cliente Troca"
    Protected WithEvents _UC_Troca_Cli_For As CustomerSwapControl
#End Region

#Region "Troca Vendedor"
    Protected WithEvents _UC_Troca_Vendedor As UC_Movimento_Troca_Vendedor


#End Region

#Region "Troca Tabela"

    Protected WithEvents _UC_Troca_Tabela_Preco As UC_Movimento_Troca_Tabela_Saida
#End Region

#Region "UC Troca Modelo Nota"
    Protected WithEvents _UC_Troca_Modelo_Nota As UC_Movimento_Troca_Modelo_Nota


#End Region

#Region "UC Troca Indicador Presencial"
    Protected WithEvents _UC_Troca_Indicador_Presencial As UC_Movimento_Troca_Presencial
#End Region

#Region "UC Edita Cli_For"

    Protected WithEvents _UC_Edita_Cli_For As UC_Edita_Cli_For


#End Region

#Region "UC Totais"
    Protected WithEvents _UC_Totais As UC_Movimento_Totais
#End Region

#Region "UC_Desconto"
    Protected WithEvents _UC_Desconto As UC_Movimento_Descontos_Acrescimos
#End Region

#Region "UC_Acrescimo"
    Protected WithEvents _UC_Acrescimo As UC_Movimento_Descontos_Acrescimos
#End Region

#Region "UC Endereco Entrega"
    Protected WithEvents _UC_Endereco_Entrega As DeliveryAddressView
#End Region

#Region "Tela Observação"
    Protected WithEvents _Tela_Observacao As UC_Movimento_Obs
#End Region

#Region "UC_Observacoes Carne"


#End Region

#Region "Tela Digita Grade"
    Protected WithEvents _Tela_Digita_Grade As Tela_Digita_Grade
#End Region

#Region "Tela Dados NFSe"
    Protected WithEvents _Tela_Dados_NFSe As Tela_Movimento_Dados_NFSe
#End Region

#Region "Tela Despesas Acessórias"
    Protected WithEvents _Tela_Despesas_Acessorias As Tela_Movimento_Despesas_Acessorias
#End Region

#Region "UC Recebimento"
    Protected WithEvents _UC_Recebimento_Pagamento As ReceiptPaymentScreen
    Public ReadOnly Property UC_Recebimento_Pagamento As ReceiptPaymentScreen
        Get
            Return _UC_Recebimento_Pagamento
        End Get
    End Property
#End Region

#Region "Usar_Tela_Inicio"
    ''' <summary>
    ''' Defaults to True; the two-argument constructor overwrites it with the caller's choice.
    ''' </summary>
    Public Overridable Property Usar_Tela_Inicio As Boolean = True

#End Region

#Region "TEF"

#Region "Tela Erro Troca Operação"
    Public ReadOnly Property Tela_Movimento_Erro_Troca_Operacao As TrocaOperacaoErroTela

#End Region


#End Region

#Region "Animando_Menu_Superior"
    Public Property Animando_Menu_Superior As Boolean
        Get
            Return _Animando_Menu_Superior
        End Get
        Set(value As Boolean)
            _Animando_Menu_Superior = value

            ' The event is raised on every assignment, even when the new value equals the old one.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Animando_Menu_Superior"))

        End Set
    End Property


#End Region

#End Region

#Region "Funcoes"

#Region "Exibir Detaihes Cliente/Fornecedor"

    Public Property Exibir_Detalhes_Cli_For As Boolean
        Get
            ' Shows the customer details only when the flag is on, a customer with a non-zero
            ' Ordem is loaded, and at least one of the four counters is positive. For example, a
            ' customer with zero reservations, orders and pending requests but one overdue account
            ' still shows details. Or is not short-circuited, so all four counters are read each
            ' time.
            Return _Exibir_Detalhes_Cli_For AndAlso
                (Controlador_Movimento.Controlador_Cli_For IsNot Nothing AndAlso
                Controlador_Movimento.Controlador_Cli_For.Linha.Ordem <> 0) AndAlso
                (Controlador_Movimento.Controlador_Cli_For.Reservas_Abertas > 0 Or
                Controlador_Movimento.Controlador_Cli_For.Encomendas_Abertas > 0 Or
                Controlador_Movimento.Controlador_Cli_For.Pedidos_Abertos > 0 Or
                Controlador_Movimento.Controlador_Cli_For.Contas_Atrasadas > 0)
        End Get
        Set(value As Boolean)
            _Exibir_Detalhes_Cli_For = value
            Envia_Propriedade_Alterada("Exibir_Detalhes_Cli_For")
            ' Exibir_Aviso_Contas_Atrasadas is announced together with this flag, so anything
            ' bound to it is re-read whenever the flag changes.
            Envia_Propriedade_Alterada("Exibir_Aviso_Contas_Atrasadas")
        End Set
    End Property

#End Region

#Region "Exibir Detalhes Operacao"
    Public Property Exibir_Detalhes_Operacao As Boolean
        Get
            ' The stored flag alone is not enough; the operations controller's Exibir_Detalhes
            ' must also be true for details to show.
            Return _Exibir_Detalhes_Operacao AndAlso Controlador_Movimento.Controlador_Operacoes.Exibir_Detalhes
        End Get
        Set(value As Boolean)
            _Exibir_Detalhes_Operacao = value
            Envia_Propriedade_Alterada("Exibir_Detalhes_Operacao")
        End Set
    End Property

#End Region

#Region "Exibir_Custo"
    Public Property Exibir_Custo As Boolean
        Get
            Return _Exibir_Custo
        End Get
        Set(value As Boolean)
            _Exibir_Custo = value
            Envia_Propriedade_Alterada("Exibir_Custo")
        End Set
    End Property

#End Region

#End Region

#Region "Button"
    Public Sub Button_Troca_Cli_For_Click()
        ' The database connection is checked before the customer swap starts, so the swap does not
        ' begin against a lost connection.
        Verifica_Conexao_Base_Dados()
        Trocar_Cliente()

    End Sub

#End Region

#Region "Properties"

#Region "Permite_Alterar_Caixa_Padrao"

    Public ReadOnly Property Permite_Alterar_Caixa_Padrao As Boolean Implements ITela_Movimento.Permite_Alterar_Caixa_Padrao
        Get

            ' A default cash register set in the movement configuration (non-zero
            ' ORDEM_CAIXA_PADRAO) takes priority, and its ALTERAR_CAIXA_PADRAO flag decides the
            ' answer without touching the database.
            If Controlador_Movimento.Configuracoes_Movimento.ORDEM_CAIXA_PADRAO <> 0 Then
                Return Controlador_Movimento.Configuracoes_Movimento.ALTERAR_CAIXA_PADRAO
            Else
                ' With no configured default and no current cash register (Ordem = 0), changing is
                ' allowed.
                If S9_Ambiente.Ambiente.Caixa_Atual.Ordem <> 0 Then
                    ' A new database context is opened on every read of this property and disposed
                    ' by Using when the getter returns.
                    Using Dados = S9_Classe_Dados.S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
                        ' Looks for the per-employee default cash register row matching the
                        ' current user, branch and cash register; the user and branch instances
                        ' are cast to their entity types to read their Ordem.
                        Dim Consulta = From F In Dados.Set(Of S9_Classe_Dados.Funcionarios_Caixas_Padrao)()
                                       Where (F.Ordem_Funcionario = CType(S9_Ambiente.Ambiente.Usuario_Atual.Instancia, S9_Classe_Dados.Funcionarios).Ordem _
                                            AndAlso F.Ordem_Filial = CType(S9_Ambiente.Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem _
                                            AndAlso F.Ordem_Caixa = S9_Ambiente.Ambiente.Caixa_Atual.Ordem)
                                       Select F

                        Dim Fil = Consulta.FirstOrDefault

                        ' With no matching row the employee is not restricted, so changing is
                        ' allowed.
                        If Fil Is Nothing Then Return True

                        ' For example, a row for employee 3, branch 1 and cash register 2 with
                        ' Permite_Alterar = False blocks the change for that user on that
                        ' register.
                        Return Fil.Permite_Alterar

                    End Using
                Else
                    Return True
                End If

            End If
        End Get

    End Property
#End Region

#Region "Grid_Raiz"
    Public ReadOnly Property Grid_Raiz As System.Windows.Controls.Grid Implements ITela_Movimento.Grid_Raiz
        Get
            ' Exposes the screen's outer grid, where overlays such as _Tela_Atalhos_Troca are
            ' added as children.
            Return Tela_Raiz
        End Get
    End Property

    Public ReadOnly Property Grid_Em_Si As System.Windows.Controls.Grid Implements ITela_Movimento.Grid_Em_Si
        Get
            Return Tela_Em_Si
        End Get
    End Property

    Protected WithEvents _UC_Troca_Simplificada As Tela_Troca_Simplificada


    Public ReadOnly Property UC_Troca_Simplificada As Tela_Troca_Simplificada
        Get
            Return _UC_Troca_Simplificada
        End Get
    End Property
#End Region

#Region "Tela_Atalho_Troca_Aberta"
    Protected ReadOnly Property Tela_Atalho_Troca_Aberta As Boolean
        Get
            ' True only when the shortcut swap screen has been created and is currently a child of
            ' Tela_Raiz; a created but removed instance counts as closed.
            Return _Tela_Atalhos_Troca IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Atalhos_Troca)
        End Get
    End Property
#End Region

#End Region

#Region "Construtor"
    Public Sub New(Usar_Tela_Inicio As Boolean, Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento)
        ' Runs the single-argument constructor first, so all its setup is done before
        ' Usar_Tela_Inicio overrides the default True.
        Me.New(Tipo_Tela)
        Me.Usar_Tela_Inicio = Usar_Tela_Inicio
    End Sub
#End Region

#Region "Log e conexão"

    ''' <summary>
    ''' Writes an action of the screen to the log of the sales. Com_Entrada_Saida and
    ''' Com_Sequencia add the movement's kind and its sequence to the text
    ''' (Classe_Movimento.Texto_Log).
    ''' </summary>
    Public Sub Grava_Log_V2(Acao As Global.System.Enum, Texto As String, Optional Com_Entrada_Saida As Boolean = False, Optional Com_Sequencia As Boolean = False)
        ' Without a controller, the text is logged exactly as passed and the two optional flags
        ' have no effect.
        If Controlador_Movimento IsNot Nothing Then Texto = Controlador_Movimento.Texto_Log(Texto, Com_Entrada_Saida, Com_Sequencia)
        S9_Classe_Dados.Util.Log.Log.EscreverAsync(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimento, S9_Classe_Dados.Util.Log.[Enum].Telas.Movimento_Saida, Acao, Texto)
    End Sub

    ''' <summary>
    ''' Shows the receipt's fields open or locked as the employee's permissions and the sale's
    ''' financial state say; the permissions may be reloaded off the UI thread.
    ''' </summary>
    Private Sub Verificar_Permissao_Acesso_Formas_Pagamento()
        ' Dispatcher.Invoke runs UpdateRecebimentoPagamentoState on the UI thread and blocks the
        ' caller until it finishes. Called from the UI thread, it runs directly.
        Dispatcher.Invoke(New Action(AddressOf UpdateRecebimentoPagamentoState))
    End Sub

#End Region

End Class
