Partial Public Module Funcoes_Util_Dados

    ''' <summary>
    ''' What Encontra_Produto found for a typed code: the product (and, for grade or edition items,
    ''' the colour and size or the edition the code names). A new one is empty (Existe False).
    ''' </summary>
    Public Class Retorno_Encontra_Produto

        Public Property Ordem As Integer
        Public Property Codigo As String
        Public Property Nome As String
        ''' <summary>The product type code (Tipos_Prod_Serv).</summary>
        Public Property Tipo As String = ""
        Public Property Ordem_Cor As Integer
        Public Property Ordem_Tamanho As Integer
        Public Property Cor As String = ""
        Public Property Tamanho As String = ""
        Public Property Nome_Cor As String = ""
        Public Property Nome_Tamanho As String = ""
        Public Property Ordem_Edicao As Integer
        Public Property Edicao As String = ""
        Public Property Nome_Edicao As String = ""
        Public Property Qtde_Fracionada_Casas_Decimais As Decimal
        Public Property Preco_Fracionado_Casas_Decimais As Decimal

        ''' <summary>True when a product was found.</summary>
        Public ReadOnly Property Existe As Boolean
            Get
                Return Ordem > 0
            End Get
        End Property

    End Class

End Module
