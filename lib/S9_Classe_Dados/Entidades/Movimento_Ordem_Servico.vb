Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Ordem_Servico.
''' </summary>
Public Class Movimento_Ordem_Servico
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Detalhe_1 As String
    Public Property Detalhe_1 As String
        Get
            Return _Detalhe_1
        End Get
        Set(value As String)
            SetProperty(_Detalhe_1, value)
        End Set
    End Property

    Private _Detalhe_2 As String
    Public Property Detalhe_2 As String
        Get
            Return _Detalhe_2
        End Get
        Set(value As String)
            SetProperty(_Detalhe_2, value)
        End Set
    End Property

    Private _Detalhe_3 As String
    Public Property Detalhe_3 As String
        Get
            Return _Detalhe_3
        End Get
        Set(value As String)
            SetProperty(_Detalhe_3, value)
        End Set
    End Property

    Private _Detalhe_4 As String
    Public Property Detalhe_4 As String
        Get
            Return _Detalhe_4
        End Get
        Set(value As String)
            SetProperty(_Detalhe_4, value)
        End Set
    End Property

    Private _Detalhe_5 As String
    Public Property Detalhe_5 As String
        Get
            Return _Detalhe_5
        End Get
        Set(value As String)
            SetProperty(_Detalhe_5, value)
        End Set
    End Property

    Private _Detalhe_6 As String
    Public Property Detalhe_6 As String
        Get
            Return _Detalhe_6
        End Get
        Set(value As String)
            SetProperty(_Detalhe_6, value)
        End Set
    End Property

    Private _Detalhe_7 As String
    Public Property Detalhe_7 As String
        Get
            Return _Detalhe_7
        End Get
        Set(value As String)
            SetProperty(_Detalhe_7, value)
        End Set
    End Property

    Private _Detalhe_8 As String
    Public Property Detalhe_8 As String
        Get
            Return _Detalhe_8
        End Get
        Set(value As String)
            SetProperty(_Detalhe_8, value)
        End Set
    End Property

    Private _Empresa As Integer
    Public Property Empresa As Integer
        Get
            Return _Empresa
        End Get
        Set(value As Integer)
            SetProperty(_Empresa, value)
        End Set
    End Property

    Private _Entregue_Data As Date?
    Public Property Entregue_Data As Date?
        Get
            Return _Entregue_Data
        End Get
        Set(value As Date?)
            SetProperty(_Entregue_Data, value)
        End Set
    End Property

    Private _Entregue_Para As String
    Public Property Entregue_Para As String
        Get
            Return _Entregue_Para
        End Get
        Set(value As String)
            SetProperty(_Entregue_Para, value)
        End Set
    End Property

    Private _Fechada As Boolean
    Public Property Fechada As Boolean
        Get
            Return _Fechada
        End Get
        Set(value As Boolean)
            SetProperty(_Fechada, value)
        End Set
    End Property

    Private _Filial As Integer
    Public Property Filial As Integer
        Get
            Return _Filial
        End Get
        Set(value As Integer)
            SetProperty(_Filial, value)
        End Set
    End Property

    Private _Nome_Prod_Serv As String
    Public Property Nome_Prod_Serv As String
        Get
            Return _Nome_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Nome_Prod_Serv, value)
        End Set
    End Property

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
        End Set
    End Property

    Private _Ordem_Credito_Cli_For As Integer
    Public Property Ordem_Credito_Cli_For As Integer
        Get
            Return _Ordem_Credito_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Credito_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer?
    Public Property Ordem_Prod_Serv As Integer?
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer?)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Tipo_Geral As String
    Public Property Tipo_Geral As String
        Get
            Return _Tipo_Geral
        End Get
        Set(value As String)
            SetProperty(_Tipo_Geral, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Entrega As Integer
    Public Property Ordem_Funcionario_Entrega As Integer
        Get
            Return _Ordem_Funcionario_Entrega
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Entrega, value)
        End Set
    End Property

    Private _Liberado_Faturar As Boolean
    ''' <summary>The order was released for billing with the batch of its delivery date.</summary>
    Public Property Liberado_Faturar As Boolean
        Get
            Return _Liberado_Faturar
        End Get
        Set(value As Boolean)
            SetProperty(_Liberado_Faturar, value)
        End Set
    End Property

    Private _Valor_Orcamento As Decimal
    Public Property Valor_Orcamento As Decimal
        Get
            Return _Valor_Orcamento
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Orcamento, value)
        End Set
    End Property

    ' The ten lines of the reported problem.
    Private _Problema_Relatado_1 As String
    Public Property Problema_Relatado_1 As String
        Get
            Return _Problema_Relatado_1
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_1, value)
        End Set
    End Property

    Private _Problema_Relatado_2 As String
    Public Property Problema_Relatado_2 As String
        Get
            Return _Problema_Relatado_2
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_2, value)
        End Set
    End Property

    Private _Problema_Relatado_3 As String
    Public Property Problema_Relatado_3 As String
        Get
            Return _Problema_Relatado_3
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_3, value)
        End Set
    End Property

    Private _Problema_Relatado_4 As String
    Public Property Problema_Relatado_4 As String
        Get
            Return _Problema_Relatado_4
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_4, value)
        End Set
    End Property

    Private _Problema_Relatado_5 As String
    Public Property Problema_Relatado_5 As String
        Get
            Return _Problema_Relatado_5
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_5, value)
        End Set
    End Property

    Private _Problema_Relatado_6 As String
    Public Property Problema_Relatado_6 As String
        Get
            Return _Problema_Relatado_6
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_6, value)
        End Set
    End Property

    Private _Problema_Relatado_7 As String
    Public Property Problema_Relatado_7 As String
        Get
            Return _Problema_Relatado_7
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_7, value)
        End Set
    End Property

    Private _Problema_Relatado_8 As String
    Public Property Problema_Relatado_8 As String
        Get
            Return _Problema_Relatado_8
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_8, value)
        End Set
    End Property

    Private _Problema_Relatado_9 As String
    Public Property Problema_Relatado_9 As String
        Get
            Return _Problema_Relatado_9
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_9, value)
        End Set
    End Property

    Private _Problema_Relatado_10 As String
    Public Property Problema_Relatado_10 As String
        Get
            Return _Problema_Relatado_10
        End Get
        Set(value As String)
            SetProperty(_Problema_Relatado_10, value)
        End Set
    End Property

    ' The ten lines of the problem found.
    Private _Problema_Encontrado_1 As String
    Public Property Problema_Encontrado_1 As String
        Get
            Return _Problema_Encontrado_1
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_1, value)
        End Set
    End Property

    Private _Problema_Encontrado_2 As String
    Public Property Problema_Encontrado_2 As String
        Get
            Return _Problema_Encontrado_2
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_2, value)
        End Set
    End Property

    Private _Problema_Encontrado_3 As String
    Public Property Problema_Encontrado_3 As String
        Get
            Return _Problema_Encontrado_3
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_3, value)
        End Set
    End Property

    Private _Problema_Encontrado_4 As String
    Public Property Problema_Encontrado_4 As String
        Get
            Return _Problema_Encontrado_4
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_4, value)
        End Set
    End Property

    Private _Problema_Encontrado_5 As String
    Public Property Problema_Encontrado_5 As String
        Get
            Return _Problema_Encontrado_5
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_5, value)
        End Set
    End Property

    Private _Problema_Encontrado_6 As String
    Public Property Problema_Encontrado_6 As String
        Get
            Return _Problema_Encontrado_6
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_6, value)
        End Set
    End Property

    Private _Problema_Encontrado_7 As String
    Public Property Problema_Encontrado_7 As String
        Get
            Return _Problema_Encontrado_7
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_7, value)
        End Set
    End Property

    Private _Problema_Encontrado_8 As String
    Public Property Problema_Encontrado_8 As String
        Get
            Return _Problema_Encontrado_8
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_8, value)
        End Set
    End Property

    Private _Problema_Encontrado_9 As String
    Public Property Problema_Encontrado_9 As String
        Get
            Return _Problema_Encontrado_9
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_9, value)
        End Set
    End Property

    Private _Problema_Encontrado_10 As String
    Public Property Problema_Encontrado_10 As String
        Get
            Return _Problema_Encontrado_10
        End Get
        Set(value As String)
            SetProperty(_Problema_Encontrado_10, value)
        End Set
    End Property

    ' The ten lines of the service performed.
    Private _Servico_Realizado_1 As String
    Public Property Servico_Realizado_1 As String
        Get
            Return _Servico_Realizado_1
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_1, value)
        End Set
    End Property

    Private _Servico_Realizado_2 As String
    Public Property Servico_Realizado_2 As String
        Get
            Return _Servico_Realizado_2
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_2, value)
        End Set
    End Property

    Private _Servico_Realizado_3 As String
    Public Property Servico_Realizado_3 As String
        Get
            Return _Servico_Realizado_3
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_3, value)
        End Set
    End Property

    Private _Servico_Realizado_4 As String
    Public Property Servico_Realizado_4 As String
        Get
            Return _Servico_Realizado_4
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_4, value)
        End Set
    End Property

    Private _Servico_Realizado_5 As String
    Public Property Servico_Realizado_5 As String
        Get
            Return _Servico_Realizado_5
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_5, value)
        End Set
    End Property

    Private _Servico_Realizado_6 As String
    Public Property Servico_Realizado_6 As String
        Get
            Return _Servico_Realizado_6
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_6, value)
        End Set
    End Property

    Private _Servico_Realizado_7 As String
    Public Property Servico_Realizado_7 As String
        Get
            Return _Servico_Realizado_7
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_7, value)
        End Set
    End Property

    Private _Servico_Realizado_8 As String
    Public Property Servico_Realizado_8 As String
        Get
            Return _Servico_Realizado_8
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_8, value)
        End Set
    End Property

    Private _Servico_Realizado_9 As String
    Public Property Servico_Realizado_9 As String
        Get
            Return _Servico_Realizado_9
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_9, value)
        End Set
    End Property

    Private _Servico_Realizado_10 As String
    Public Property Servico_Realizado_10 As String
        Get
            Return _Servico_Realizado_10
        End Get
        Set(value As String)
            SetProperty(_Servico_Realizado_10, value)
        End Set
    End Property

    ' The budget: the customer contacted, its approval and by whom, its notes and the deadline to finish.
    Private _Cliente_Contactado As Boolean
    Public Property Cliente_Contactado As Boolean
        Get
            Return _Cliente_Contactado
        End Get
        Set(value As Boolean)
            SetProperty(_Cliente_Contactado, value)
        End Set
    End Property

    Private _Orcamento_Aprovado As Boolean
    Public Property Orcamento_Aprovado As Boolean
        Get
            Return _Orcamento_Aprovado
        End Get
        Set(value As Boolean)
            SetProperty(_Orcamento_Aprovado, value)
        End Set
    End Property

    Private _Orcamento_Aprovado_Por As String
    Public Property Orcamento_Aprovado_Por As String
        Get
            Return _Orcamento_Aprovado_Por
        End Get
        Set(value As String)
            SetProperty(_Orcamento_Aprovado_Por, value)
        End Set
    End Property

    Private _Orcamento_Obs1 As String
    Public Property Orcamento_Obs1 As String
        Get
            Return _Orcamento_Obs1
        End Get
        Set(value As String)
            SetProperty(_Orcamento_Obs1, value)
        End Set
    End Property

    Private _Orcamento_Obs2 As String
    Public Property Orcamento_Obs2 As String
        Get
            Return _Orcamento_Obs2
        End Get
        Set(value As String)
            SetProperty(_Orcamento_Obs2, value)
        End Set
    End Property

    Private _Orcamento_Obs3 As String
    Public Property Orcamento_Obs3 As String
        Get
            Return _Orcamento_Obs3
        End Get
        Set(value As String)
            SetProperty(_Orcamento_Obs3, value)
        End Set
    End Property

    Private _Orcamento_Prazo_Conclusao As Date?
    Public Property Orcamento_Prazo_Conclusao As Date?
        Get
            Return _Orcamento_Prazo_Conclusao
        End Get
        Set(value As Date?)
            SetProperty(_Orcamento_Prazo_Conclusao, value)
        End Set
    End Property

End Class
