Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Dados_NFSe: the service invoice (NFS-e) data typed for a movement of
''' services only (the screen of NFS-e data shows one field per property).
''' </summary>
Public Class Movimento_Dados_NFSe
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

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Item_Lista_Servico As String
    ''' <summary>Item of the national list of services.</summary>
    Public Property Item_Lista_Servico As String
        Get
            Return _Item_Lista_Servico
        End Get
        Set(value As String)
            SetProperty(_Item_Lista_Servico, value)
        End Set
    End Property

    Private _Codigo_Tributacao_Municipio As String
    Public Property Codigo_Tributacao_Municipio As String
        Get
            Return _Codigo_Tributacao_Municipio
        End Get
        Set(value As String)
            SetProperty(_Codigo_Tributacao_Municipio, value)
        End Set
    End Property

    Private _Aliquota_ISS As Decimal
    Public Property Aliquota_ISS As Decimal
        Get
            Return _Aliquota_ISS
        End Get
        Set(value As Decimal)
            SetProperty(_Aliquota_ISS, value)
        End Set
    End Property

    Private _ISS_Retido As Boolean
    Public Property ISS_Retido As Boolean
        Get
            Return _ISS_Retido
        End Get
        Set(value As Boolean)
            SetProperty(_ISS_Retido, value)
        End Set
    End Property

    Private _Discriminacao As String
    ''' <summary>Description of the services printed on the NFS-e.</summary>
    Public Property Discriminacao As String
        Get
            Return _Discriminacao
        End Get
        Set(value As String)
            SetProperty(_Discriminacao, value)
        End Set
    End Property

End Class
