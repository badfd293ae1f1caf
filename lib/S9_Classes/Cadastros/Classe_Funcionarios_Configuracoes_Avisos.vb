Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The notices an employee sees when the system opens (one setting per notice, kept for the employee):
''' each is shown unless turned off; ALTURA_AVISO_A_FAZER is the number of lines of the things-to-do
''' notice. Lista_Objeto_Selecionado lists the settings for the grid (Criar makes those missing with
''' their defaults); Gravar_Lista writes them.
''' </summary>
Public Class Classe_Funcionarios_Configuracoes_Avisos
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela As String = "AVISOS_FUNCIONARIO"

    ''' <summary>The notices, with the value each has when the employee set none.</summary>
    Public Shared ReadOnly Property Padroes As New Dictionary(Of String, Object) From {
        {"VER_A_FAZER", True},
        {"VER_AVISOS_SISTEMA", True},
        {"VER_ANIVERSARIANTES_DIA", True},
        {"ANIVERSARIOS_FUNCIONARIOS_ATE_UMA_SEMANA", True},
        {"VER_COMPROMISSOS_DIA", True},
        {"VER_DOCUMENTOS_VENCIDOS", True},
        {"VER_MENSAGENS_NAO_LIDAS", True},
        {"CONTATOS_PENDENTES", True},
        {"CONTAS_A_PAGAR", True},
        {"TOTAIS_CONTAS_A_PAGAR", True},
        {"CONTAS_A_RECEBER", True},
        {"TOTAIS_CONTAS_A_RECEBER", True},
        {"CARTOES_A_RECEBER", True},
        {"TOTAIS_CARTOES_A_RECEBER", True},
        {"CHEQUES_A_DEPOSITAR", True},
        {"TOTAIS_CHEQUES_A_DEPOSITAR", True},
        {"SALDO_CAIXAS", True},
        {"PASSOS_COBRANCAS_FATURA", True},
        {"TITULOS_A_SEREM_RETIRADOS_PROTESTO", True},
        {"TITULOS_EM_PROTESTO_NAO_RECEBIDOS", True},
        {"CONTAGENS_ESTOQUE_ANDAMENTO", True},
        {"PEDIDOS_COMPRA_NAO_RECEBIDOS", True},
        {"PRODUTOS_ESTOQUE_ZERO_NEGATIVO", True},
        {"ALTURA_AVISO_A_FAZER", 3},
        {"ABA_TELA_INICIAL", 0}
    }

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, Ordem_Funcionario, Nome_Tela, "", True)
        Me.Ordem_Funcionario = Ordem_Funcionario
    End Sub

    Public ReadOnly Property Ordem_Funcionario As Integer

    ''' <summary>The settings of the employee, one row per notice (what the grid edits).</summary>
    Public ReadOnly Property Lista_Objeto_Selecionado As IList
        Get
            Return Lista
        End Get
    End Property

    ''' <summary>Makes, with its default, the setting of every notice the employee has none of.</summary>
    Public Sub Criar()
        For Each Padrao In Padroes
            If Valor_Campo(Padrao.Key) Is Nothing Then Valor_Campo(Padrao.Key) = Padrao.Value
        Next
        Envia_Propriedade_Alterada("Lista_Objeto_Selecionado")
    End Sub

    ''' <summary>Writes the settings, away from the screen's thread.</summary>
    Public Shadows Function Gravar_Lista() As Task
        Return Task.Run(Sub() Gravar_Lista_Sync())
    End Function

    ''' <summary>The lines of the things-to-do notice.</summary>
    Public Property ALTURA_AVISO_A_FAZER As Integer
        Get
            Return Valor_Campo_Tipado("ALTURA_AVISO_A_FAZER", CInt(Padroes("ALTURA_AVISO_A_FAZER")))
        End Get
        Set(value As Integer)
            Valor_Campo("ALTURA_AVISO_A_FAZER") = value
        End Set
    End Property

    ''' <summary>The tab the notices board shows first ("Exibir na tela inicial"), in the board's order: 0 system, 1 registers, 2 movement, 3 finance, 4 office.</summary>
    Public Property ABA_TELA_INICIAL As Integer
        Get
            Return Valor_Campo_Tipado("ABA_TELA_INICIAL", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("ABA_TELA_INICIAL") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the things to do.</summary>
    Public Property VER_A_FAZER As Boolean
        Get
            Return Valor_Campo_Tipado("VER_A_FAZER", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("VER_A_FAZER") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the system notices.</summary>
    Public Property VER_AVISOS_SISTEMA As Boolean
        Get
            Return Valor_Campo_Tipado("VER_AVISOS_SISTEMA", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("VER_AVISOS_SISTEMA") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the customers whose birthday is today.</summary>
    Public Property VER_ANIVERSARIANTES_DIA As Boolean
        Get
            Return Valor_Campo_Tipado("VER_ANIVERSARIANTES_DIA", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("VER_ANIVERSARIANTES_DIA") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the employees whose birthday is within a week.</summary>
    Public Property ANIVERSARIOS_FUNCIONARIOS_ATE_UMA_SEMANA As Boolean
        Get
            Return Valor_Campo_Tipado("ANIVERSARIOS_FUNCIONARIOS_ATE_UMA_SEMANA", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("ANIVERSARIOS_FUNCIONARIOS_ATE_UMA_SEMANA") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the appointments of the day.</summary>
    Public Property VER_COMPROMISSOS_DIA As Boolean
        Get
            Return Valor_Campo_Tipado("VER_COMPROMISSOS_DIA", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("VER_COMPROMISSOS_DIA") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the documents past their date.</summary>
    Public Property VER_DOCUMENTOS_VENCIDOS As Boolean
        Get
            Return Valor_Campo_Tipado("VER_DOCUMENTOS_VENCIDOS", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("VER_DOCUMENTOS_VENCIDOS") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the unread messages.</summary>
    Public Property VER_MENSAGENS_NAO_LIDAS As Boolean
        Get
            Return Valor_Campo_Tipado("VER_MENSAGENS_NAO_LIDAS", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("VER_MENSAGENS_NAO_LIDAS") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the pending contacts.</summary>
    Public Property CONTATOS_PENDENTES As Boolean
        Get
            Return Valor_Campo_Tipado("CONTATOS_PENDENTES", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("CONTATOS_PENDENTES") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the accounts to pay.</summary>
    Public Property CONTAS_A_PAGAR As Boolean
        Get
            Return Valor_Campo_Tipado("CONTAS_A_PAGAR", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("CONTAS_A_PAGAR") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the totals of the accounts to pay.</summary>
    Public Property TOTAIS_CONTAS_A_PAGAR As Boolean
        Get
            Return Valor_Campo_Tipado("TOTAIS_CONTAS_A_PAGAR", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TOTAIS_CONTAS_A_PAGAR") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the accounts to receive.</summary>
    Public Property CONTAS_A_RECEBER As Boolean
        Get
            Return Valor_Campo_Tipado("CONTAS_A_RECEBER", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("CONTAS_A_RECEBER") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the totals of the accounts to receive.</summary>
    Public Property TOTAIS_CONTAS_A_RECEBER As Boolean
        Get
            Return Valor_Campo_Tipado("TOTAIS_CONTAS_A_RECEBER", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TOTAIS_CONTAS_A_RECEBER") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the card payments to receive.</summary>
    Public Property CARTOES_A_RECEBER As Boolean
        Get
            Return Valor_Campo_Tipado("CARTOES_A_RECEBER", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("CARTOES_A_RECEBER") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the totals of the card payments to receive.</summary>
    Public Property TOTAIS_CARTOES_A_RECEBER As Boolean
        Get
            Return Valor_Campo_Tipado("TOTAIS_CARTOES_A_RECEBER", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TOTAIS_CARTOES_A_RECEBER") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the cheques to deposit.</summary>
    Public Property CHEQUES_A_DEPOSITAR As Boolean
        Get
            Return Valor_Campo_Tipado("CHEQUES_A_DEPOSITAR", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("CHEQUES_A_DEPOSITAR") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the totals of the cheques to deposit.</summary>
    Public Property TOTAIS_CHEQUES_A_DEPOSITAR As Boolean
        Get
            Return Valor_Campo_Tipado("TOTAIS_CHEQUES_A_DEPOSITAR", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TOTAIS_CHEQUES_A_DEPOSITAR") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the balances of the cash registers.</summary>
    Public Property SALDO_CAIXAS As Boolean
        Get
            Return Valor_Campo_Tipado("SALDO_CAIXAS", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("SALDO_CAIXAS") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the steps of the invoice collections.</summary>
    Public Property PASSOS_COBRANCAS_FATURA As Boolean
        Get
            Return Valor_Campo_Tipado("PASSOS_COBRANCAS_FATURA", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("PASSOS_COBRANCAS_FATURA") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the bills to take out of protest.</summary>
    Public Property TITULOS_A_SEREM_RETIRADOS_PROTESTO As Boolean
        Get
            Return Valor_Campo_Tipado("TITULOS_A_SEREM_RETIRADOS_PROTESTO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TITULOS_A_SEREM_RETIRADOS_PROTESTO") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the bills in protest not received.</summary>
    Public Property TITULOS_EM_PROTESTO_NAO_RECEBIDOS As Boolean
        Get
            Return Valor_Campo_Tipado("TITULOS_EM_PROTESTO_NAO_RECEBIDOS", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("TITULOS_EM_PROTESTO_NAO_RECEBIDOS") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the stock counts in progress.</summary>
    Public Property CONTAGENS_ESTOQUE_ANDAMENTO As Boolean
        Get
            Return Valor_Campo_Tipado("CONTAGENS_ESTOQUE_ANDAMENTO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("CONTAGENS_ESTOQUE_ANDAMENTO") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the purchase orders not received.</summary>
    Public Property PEDIDOS_COMPRA_NAO_RECEBIDOS As Boolean
        Get
            Return Valor_Campo_Tipado("PEDIDOS_COMPRA_NAO_RECEBIDOS", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("PEDIDOS_COMPRA_NAO_RECEBIDOS") = value
        End Set
    End Property

    ''' <summary>Whether the employee sees the products with zero or negative stock.</summary>
    Public Property PRODUTOS_ESTOQUE_ZERO_NEGATIVO As Boolean
        Get
            Return Valor_Campo_Tipado("PRODUTOS_ESTOQUE_ZERO_NEGATIVO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("PRODUTOS_ESTOQUE_ZERO_NEGATIVO") = value
        End Set
    End Property

End Class
