Imports JaltaRio_Classe_Dados

''' <summary>
''' A product whose bar code (EAN, the product's Cod_Fornec6) fails the check: its Ordem and Codigo open it in the
''' product register, ProdutoFiscal holds what the list shows of it.
''' </summary>
Public Class Validar_EAN_Invalido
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

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _EAN As String
    Public Property EAN As String
        Get
            Return _EAN
        End Get
        Set(value As String)
            SetProperty(_EAN, value)
        End Set
    End Property

    Private _Ncm As String
    Public Property Ncm As String
        Get
            Return _Ncm
        End Get
        Set(value As String)
            SetProperty(_Ncm, value)
        End Set
    End Property

    Private _ProdutoFiscal As Validar_EAN_Produto_Fiscal
    Public Property ProdutoFiscal As Validar_EAN_Produto_Fiscal
        Get
            Return _ProdutoFiscal
        End Get
        Set(value As Validar_EAN_Produto_Fiscal)
            SetProperty(_ProdutoFiscal, value)
        End Set
    End Property

End Class
