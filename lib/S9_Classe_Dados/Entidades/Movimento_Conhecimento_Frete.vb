Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Conhecimento_Frete: a freight bill (conhecimento de frete, CT-e) of the
''' goods of a movement, with its carrier, CFOP, value and taxes.
''' </summary>
Public Class Movimento_Conhecimento_Frete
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

    ''' <summary>The movement whose goods the bill carried.</summary>
    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    ''' <summary>The bill's document row (model, series, number, date).</summary>
    Private _Ordem_Movimento_Documentos_Fiscais As Integer
    Public Property Ordem_Movimento_Documentos_Fiscais As Integer
        Get
            Return _Ordem_Movimento_Documentos_Fiscais
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Documentos_Fiscais, value)
        End Set
    End Property

    ''' <summary>The carrier (table Frete).</summary>
    Private _Ordem_Frete As Integer
    Public Property Ordem_Frete As Integer
        Get
            Return _Ordem_Frete
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Frete, value)
        End Set
    End Property

    Private _Ordem_CFOP As Integer
    Public Property Ordem_CFOP As Integer
        Get
            Return _Ordem_CFOP
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP, value)
        End Set
    End Property

    ''' <summary>The freight value of the bill.</summary>
    Private _Valor As Decimal
    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    Private _Valor_Desconto As Decimal
    Public Property Valor_Desconto As Decimal
        Get
            Return _Valor_Desconto
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Desconto, value)
        End Set
    End Property

    ''' <summary>0 CIF (by the issuer), 1 FOB (by the recipient), 2 REB (redispatch).</summary>
    Private _Modalidade_Frete As String
    Public Property Modalidade_Frete As String
        Get
            Return _Modalidade_Frete
        End Get
        Set(value As String)
            SetProperty(_Modalidade_Frete, value)
        End Set
    End Property

    ''' <summary>The CT-e access key.</summary>
    Private _Id_Conhecimento As String
    Public Property Id_Conhecimento As String
        Get
            Return _Id_Conhecimento
        End Get
        Set(value As String)
            SetProperty(_Id_Conhecimento, value)
        End Set
    End Property

    Private _Cancelada As Boolean
    Public Property Cancelada As Boolean
        Get
            Return _Cancelada
        End Get
        Set(value As Boolean)
            SetProperty(_Cancelada, value)
        End Set
    End Property

    Private _ICMS_CST As String
    Public Property ICMS_CST As String
        Get
            Return _ICMS_CST
        End Get
        Set(value As String)
            SetProperty(_ICMS_CST, value)
        End Set
    End Property

    Private _ICMS_Base As Decimal
    Public Property ICMS_Base As Decimal
        Get
            Return _ICMS_Base
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Base, value)
        End Set
    End Property

    Private _ICMS_Percentual As Decimal
    Public Property ICMS_Percentual As Decimal
        Get
            Return _ICMS_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Percentual, value)
        End Set
    End Property

    Private _ICMS_Valor As Decimal
    Public Property ICMS_Valor As Decimal
        Get
            Return _ICMS_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Valor, value)
        End Set
    End Property

    Private _PIS_CST As String
    Public Property PIS_CST As String
        Get
            Return _PIS_CST
        End Get
        Set(value As String)
            SetProperty(_PIS_CST, value)
        End Set
    End Property

    Private _PIS_Base As Decimal
    Public Property PIS_Base As Decimal
        Get
            Return _PIS_Base
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_Base, value)
        End Set
    End Property

    Private _PIS_Percentual As Decimal
    Public Property PIS_Percentual As Decimal
        Get
            Return _PIS_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_Percentual, value)
        End Set
    End Property

    Private _PIS_Valor As Decimal
    Public Property PIS_Valor As Decimal
        Get
            Return _PIS_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_Valor, value)
        End Set
    End Property

    Private _COFINS_CST As String
    Public Property COFINS_CST As String
        Get
            Return _COFINS_CST
        End Get
        Set(value As String)
            SetProperty(_COFINS_CST, value)
        End Set
    End Property

    Private _COFINS_Base As Decimal
    Public Property COFINS_Base As Decimal
        Get
            Return _COFINS_Base
        End Get
        Set(value As Decimal)
            SetProperty(_COFINS_Base, value)
        End Set
    End Property

    Private _COFINS_Percentual As Decimal
    Public Property COFINS_Percentual As Decimal
        Get
            Return _COFINS_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_COFINS_Percentual, value)
        End Set
    End Property

    Private _COFINS_Valor As Decimal
    Public Property COFINS_Valor As Decimal
        Get
            Return _COFINS_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_COFINS_Valor, value)
        End Set
    End Property

    Private _Codigo_Base_PIS_COFINS As String
    Public Property Codigo_Base_PIS_COFINS As String
        Get
            Return _Codigo_Base_PIS_COFINS
        End Get
        Set(value As String)
            SetProperty(_Codigo_Base_PIS_COFINS, value)
        End Set
    End Property

    Private _Observacao_Fiscal As String
    Public Property Observacao_Fiscal As String
        Get
            Return _Observacao_Fiscal
        End Get
        Set(value As String)
            SetProperty(_Observacao_Fiscal, value)
        End Set
    End Property

End Class
