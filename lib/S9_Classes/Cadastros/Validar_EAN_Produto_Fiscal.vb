Imports JaltaRio_Classe_Dados

''' <summary>
''' The product data the EAN check lists beside a code that fails: code, name, sale unit and IPI.
''' </summary>
Public Class Validar_EAN_Produto_Fiscal
    Inherits BindableBase

    Private _Cod_Prod As String
    Public Property Cod_Prod As String
        Get
            Return _Cod_Prod
        End Get
        Set(value As String)
            SetProperty(_Cod_Prod, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Unidade_medida As String
    Public Property Unidade_medida As String
        Get
            Return _Unidade_medida
        End Get
        Set(value As String)
            SetProperty(_Unidade_medida, value)
        End Set
    End Property

End Class
