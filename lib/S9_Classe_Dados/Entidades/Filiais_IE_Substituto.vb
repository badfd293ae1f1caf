Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Filiais_IE_Substituto: the state registration of a branch as ICMS tax substitute
''' in another state (UF), with the balance of substitute ICMS brought forward.
''' </summary>
Public Class Filiais_IE_Substituto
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

    Private _IE_Substituto As String
    Public Property IE_Substituto As String
        Get
            Return _IE_Substituto
        End Get
        Set(value As String)
            SetProperty(_IE_Substituto, value)
        End Set
    End Property

    Private _Valor_Saldo_Anterior_ICMS_Substituto As Decimal
    Public Property Valor_Saldo_Anterior_ICMS_Substituto As Decimal
        Get
            Return _Valor_Saldo_Anterior_ICMS_Substituto
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Saldo_Anterior_ICMS_Substituto, value)
        End Set
    End Property

End Class
