Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Entrega: a sale to be delivered by one of the branch's own vehicles (Ordem_Transporte): its number, customer, city and note, and on its return to whom and when it was delivered, or why not (Motivo).
''' </summary>
Public Class View_Movimento_Entrega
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

    Private _Ordem_Transporte As Integer
    Public Property Ordem_Transporte As Integer
        Get
            Return _Ordem_Transporte
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Transporte, value)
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

    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
        End Set
    End Property

    Private _Num_Saida_Tela As String
    Public Property Num_Saida_Tela As String
        Get
            Return _Num_Saida_Tela
        End Get
        Set(value As String)
            SetProperty(_Num_Saida_Tela, value)
        End Set
    End Property

    Private _Nome_Cliente As String
    Public Property Nome_Cliente As String
        Get
            Return _Nome_Cliente
        End Get
        Set(value As String)
            SetProperty(_Nome_Cliente, value)
        End Set
    End Property

    Private _Nome_Cidade_Entrega As String
    Public Property Nome_Cidade_Entrega As String
        Get
            Return _Nome_Cidade_Entrega
        End Get
        Set(value As String)
            SetProperty(_Nome_Cidade_Entrega, value)
        End Set
    End Property

    Private _Data_Emissao_NFe As Date?
    Public Property Data_Emissao_NFe As Date?
        Get
            Return _Data_Emissao_NFe
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao_NFe, value)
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

    Private _Entregue_Em As Date?
    Public Property Entregue_Em As Date?
        Get
            Return _Entregue_Em
        End Get
        Set(value As Date?)
            SetProperty(_Entregue_Em, value)
        End Set
    End Property

    Private _Motivo As String
    Public Property Motivo As String
        Get
            Return _Motivo
        End Get
        Set(value As String)
            SetProperty(_Motivo, value)
        End Set
    End Property

    ''' <summary>The number of the sale's authorised NF-e (0: none yet).</summary>
    Private _NF_Numero As Integer
    Public Property NF_Numero As Integer
        Get
            Return _NF_Numero
        End Get
        Set(value As Integer)
            SetProperty(_NF_Numero, value)
        End Set
    End Property

End Class
