Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Classe_Imposto_Operacao.
''' </summary>
Public Class View_Classe_Imposto_Operacao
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

    Private _Codigo_Operacao As String
    Public Property Codigo_Operacao As String
        Get
            Return _Codigo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Operacao, value)
        End Set
    End Property

    Private _Estados As String
    Public Property Estados As String
        Get
            Return _Estados
        End Get
        Set(value As String)
            SetProperty(_Estados, value)
        End Set
    End Property

    Private _ICMS_Calcula_Norm As Decimal
    Public Property ICMS_Calcula_Norm As Decimal
        Get
            Return _ICMS_Calcula_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Calcula_Norm, value)
        End Set
    End Property

    Private _ICMS_Percentual_Norm As Decimal
    Public Property ICMS_Percentual_Norm As Decimal
        Get
            Return _ICMS_Percentual_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Percentual_Norm, value)
        End Set
    End Property

    Private _IPI_Calcula As Decimal
    Public Property IPI_Calcula As Decimal
        Get
            Return _IPI_Calcula
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_Calcula, value)
        End Set
    End Property

    Private _IPI_Percentual As Decimal
    Public Property IPI_Percentual As Decimal
        Get
            Return _IPI_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_Percentual, value)
        End Set
    End Property

    Private _Ordem_Classe_Imposto As Integer
    Public Property Ordem_Classe_Imposto As Integer
        Get
            Return _Ordem_Classe_Imposto
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe_Imposto, value)
        End Set
    End Property

End Class
