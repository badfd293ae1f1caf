''' <summary>
''' A line of the product information: the movement (sequence, day), its supplier or customer (code and name, as the
''' grids' Fornecedor and Cliente columns show them), the quantity, unit price and what is still out.
''' </summary>
Public Class Linha_Info_Prod
    Public Property Sequencia As Integer
    Public Property Data As Date?
    Public Property Codigo_Pessoa As String
    Public Property Nome_Pessoa As String
    Public Property Quantidade As Decimal
    Public Property Preco_Unitario As Decimal
    Public Property Saldo As Decimal

    Public ReadOnly Property Codigo_For As String
        Get
            Return Codigo_Pessoa
        End Get
    End Property

    Public ReadOnly Property Nome_For As String
        Get
            Return Nome_Pessoa
        End Get
    End Property

    Public ReadOnly Property Codigo_Cli As String
        Get
            Return Codigo_Pessoa
        End Get
    End Property

    Public ReadOnly Property Nome_Cli As String
        Get
            Return Nome_Pessoa
        End Get
    End Property
End Class
