Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>
''' The notices board (the notices dashboard): one controller per notice, the current employee's choice of notices
''' (Configuracoes_Funcionarios) and, per tab, how many items its notices hold (Total_*), which Calcula_Totais counts
''' again. One board is shared by the screen and its tabs (Instancia).
''' </summary>
Public Class Classe_Quadro_Avisos
    Inherits BindableBase

    Private Shared _Instancia As Classe_Quadro_Avisos
    Private _Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos
    Private _Total_Movimento, _Total_Cadastro, _Total_Financeiro, _Total_Escritorio, _Total_Sistema As Integer

    Public Shared ReadOnly Property Instancia As Classe_Quadro_Avisos
        Get
            If _Instancia Is Nothing Then _Instancia = New Classe_Quadro_Avisos
            Return _Instancia
        End Get
    End Property

    ''' <summary>The notices the current employee sees (read the first time they are asked for).</summary>
    Public ReadOnly Property Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos
        Get
            If _Configuracoes_Funcionarios Is Nothing Then
                _Configuracoes_Funcionarios = New Classe_Funcionarios_Configuracoes_Avisos(Ordem_Usuario_Atual())
            End If
            Return _Configuracoes_Funcionarios
        End Get
    End Property

    Public ReadOnly Property Controlador_Log As New Classe_Log
    Public ReadOnly Property Controlador_Aviso_A_Fazer As New Classe_Aviso_A_Fazer
    Public ReadOnly Property Controlador_Aviso_Agenda_Aniversariantes As New Classe_Aviso_Agenda_Aniversariantes
    Public ReadOnly Property Controlador_Aviso_Compromissos As New Classe_Aviso_Compromissos
    Public ReadOnly Property Controlador_Aviso_Documentos_Vencidos As New Classe_Aviso_Documentos_Vencidos
    Public ReadOnly Property Controlador_Aviso_Mensagens_Nao_Lidas As New Classe_Aviso_Mensagens_Nao_Lidas
    Public ReadOnly Property Controlador_Aviso_Contatos_Pendentes As New Classe_Aviso_Contatos_Pendentes
    Public ReadOnly Property Controlador_Aviso_Funcionarios_Aniversariantes As New Classe_Aviso_Funcionarios_Aniversariantes
    Public ReadOnly Property Controlador_Aviso_Contagens_Abertas As New Classe_Aviso_Contagens_Abertas
    Public ReadOnly Property Controlador_Aviso_Pedidos_Pendentes As New Classe_Aviso_Pedidos_Pendentes
    Public ReadOnly Property Controlador_Aviso_Produtos_Sem_Estoque As New Classe_Aviso_Produtos_Sem_Estoque
    Public ReadOnly Property Controlador_Aviso_Cartoes_Nao_Recebidos As New Classe_Aviso_Cartoes_Nao_Recebidos
    Public ReadOnly Property Controlador_Aviso_Cheques_Depositar As New Classe_Aviso_Cheques_Depositar
    Public ReadOnly Property Controlador_Aviso_Contas_Pagar As New Classe_Aviso_Contas_Pagar
    Public ReadOnly Property Controlador_Aviso_Contas_Receber As New Classe_Aviso_Contas_Receber
    Public ReadOnly Property Controlador_Aviso_Totais As New Classe_Aviso_Totais
    Public ReadOnly Property Controlador_Aviso_Cobranca_Detalhes As New Classe_Aviso_Cobranca_Detalhes
    Public ReadOnly Property Controlador_Aviso_Retirar_Protesto As New Classe_Aviso_Retirar_Protesto
    Public ReadOnly Property Controlador_Aviso_Protestos_Nao_Recebidos As New Classe_Aviso_Protestos_Nao_Recebidos
    Public ReadOnly Property Controlador_Saldo_Caixa_Relatorio As New Classe_Saldo_Caixa_Relatorio

#Region "Totais"

    Public Property Total_Movimento As Integer
        Get
            Return _Total_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Total_Movimento, value)
        End Set
    End Property

    Public Property Total_Cadastro As Integer
        Get
            Return _Total_Cadastro
        End Get
        Set(value As Integer)
            SetProperty(_Total_Cadastro, value)
        End Set
    End Property

    Public Property Total_Financeiro As Integer
        Get
            Return _Total_Financeiro
        End Get
        Set(value As Integer)
            SetProperty(_Total_Financeiro, value)
        End Set
    End Property

    Public Property Total_Escritorio As Integer
        Get
            Return _Total_Escritorio
        End Get
        Set(value As Integer)
            SetProperty(_Total_Escritorio, value)
        End Set
    End Property

    Public Property Total_Sistema As Integer
        Get
            Return _Total_Sistema
        End Get
        Set(value As Integer)
            SetProperty(_Total_Sistema, value)
        End Set
    End Property

    ''' <summary>Counts every tab again, one after the other.</summary>
    Public Async Function Calcula_Totais() As Task
        Await Pesquisar_Contagens_Movimento()
        Await Pesquisar_Contagens_Cadastro()
        Await Pesquisar_Contagens_Financeiro()
        Await Pesquisar_Contagens_Escritorio()
        Pesquisar_Contagens_Sistema()
    End Function

    Public Async Function Pesquisar_Contagens_Movimento() As Task
        Dim C = Configuracoes_Funcionarios
        Total_Movimento = Await Contar({Aviso(C.CONTAGENS_ESTOQUE_ANDAMENTO, Controlador_Aviso_Contagens_Abertas),
                                        Aviso(C.PEDIDOS_COMPRA_NAO_RECEBIDOS, Controlador_Aviso_Pedidos_Pendentes),
                                        Aviso(C.PRODUTOS_ESTOQUE_ZERO_NEGATIVO, Controlador_Aviso_Produtos_Sem_Estoque)})
    End Function

    Public Async Function Pesquisar_Contagens_Cadastro() As Task
        Dim C = Configuracoes_Funcionarios
        Total_Cadastro = Await Contar({Aviso(C.CONTATOS_PENDENTES, Controlador_Aviso_Contatos_Pendentes),
                                       Aviso(C.ANIVERSARIOS_FUNCIONARIOS_ATE_UMA_SEMANA, Controlador_Aviso_Funcionarios_Aniversariantes)})
    End Function

    Public Async Function Pesquisar_Contagens_Financeiro() As Task
        Dim C = Configuracoes_Funcionarios
        Total_Financeiro = Await Contar({Aviso(C.CARTOES_A_RECEBER, Controlador_Aviso_Cartoes_Nao_Recebidos),
                                         Aviso(C.CHEQUES_A_DEPOSITAR, Controlador_Aviso_Cheques_Depositar),
                                         Aviso(C.CONTAS_A_PAGAR, Controlador_Aviso_Contas_Pagar),
                                         Aviso(C.CONTAS_A_RECEBER, Controlador_Aviso_Contas_Receber),
                                         Aviso(C.PASSOS_COBRANCAS_FATURA, Controlador_Aviso_Cobranca_Detalhes),
                                         Aviso(C.TITULOS_A_SEREM_RETIRADOS_PROTESTO, Controlador_Aviso_Retirar_Protesto),
                                         Aviso(C.TITULOS_EM_PROTESTO_NAO_RECEBIDOS, Controlador_Aviso_Protestos_Nao_Recebidos),
                                         Aviso(C.SALDO_CAIXAS, Controlador_Saldo_Caixa_Relatorio)})
        Controlador_Aviso_Totais.Pesquisas_Terminadas(Controlador_Aviso_Cartoes_Nao_Recebidos.Lista, Controlador_Aviso_Cheques_Depositar.Lista,
                                                      Controlador_Aviso_Contas_Pagar.Lista, Controlador_Aviso_Contas_Receber.Lista)
    End Function

    Public Async Function Pesquisar_Contagens_Escritorio() As Task
        Dim C = Configuracoes_Funcionarios
        Total_Escritorio = Await Contar({Aviso(C.VER_A_FAZER, Controlador_Aviso_A_Fazer),
                                         Aviso(C.VER_ANIVERSARIANTES_DIA, Controlador_Aviso_Agenda_Aniversariantes),
                                         Aviso(C.VER_COMPROMISSOS_DIA, Controlador_Aviso_Compromissos),
                                         Aviso(C.VER_DOCUMENTOS_VENCIDOS, Controlador_Aviso_Documentos_Vencidos),
                                         Aviso(C.VER_MENSAGENS_NAO_LIDAS, Controlador_Aviso_Mensagens_Nao_Lidas)})
    End Function

    ''' <summary>Reads the newest log entries of the branch (the system tab).</summary>
    Public Sub Pesquisar_Contagens_Sistema()
        If Not Configuracoes_Funcionarios.VER_AVISOS_SISTEMA Then Total_Sistema = 0 : Exit Sub
        Controlador_Log.Pesquisar(12, True)
        Total_Sistema = Controlador_Log.Quantidade_Aviso
    End Sub

    Private Shared Function Aviso(Ver As Boolean, Controlador As IClasse_Aviso) As IClasse_Aviso
        Return If(Ver, Controlador, Nothing)
    End Function

    ''' <summary>Queries the notices the employee sees and adds up what they found.</summary>
    Private Shared Async Function Contar(Avisos As IEnumerable(Of IClasse_Aviso)) As Task(Of Integer)
        Dim Total = 0
        For Each Item In Avisos.Where(Function(A) A IsNot Nothing)
            Await Item.Atualizar_Aviso()
            Total += Item.Quantidade_Aviso
        Next
        Return Total
    End Function

#End Region

    ''' <summary>The movement whose payment created the account (0 when the account came from no movement).</summary>
    Public Function Retorna_Ordem_Movimento_Referente_Financeiro(Ordem_Conta As Integer) As Integer
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Return (From C In Contexto.Set(Of Financeiro_Contas)()
                    Join F In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)() On C.Ordem_Formas_Recebimento_Pagamento Equals F.Ordem
                    Where C.Ordem = Ordem_Conta
                    Select F.Ordem_Movimento).FirstOrDefault()
        End Using
    End Function

End Class
