Imports JaltaRio_Classe_Dados

''' <summary>
''' A product (colour, size, edition) consigned to the customer, as the settlement shows it: the balance still
''' consigned (Quantidade_Saldo) and how much of it is returned, sold (Efetivada) and consigned again; what is not yet
''' informed is Quantidade_Restante.
''' </summary>
Public Class Consignacao_AcertoDetalhe
    Inherits BindableBase

    Public Property Ordem_Prod_Serv As Integer
    Public Property Prod_Serv_Codigo As String = ""
    Public Property Prod_Serv_Nome As String = ""
    Public Property Prod_Serv_Tipo As String = ""
    Public Property Ordem_Cor As Integer
    Public Property Cores_Codigo As String = ""
    Public Property Ordem_Tamanho As Integer
    Public Property Tamanhos_Codigo As String = ""
    Public Property Ordem_Edicao As Integer
    Public Property Edicao_Codigo As String = ""
    Public Property Serie As String = ""
    Public Property Lote As String = ""
    Public Property Ordem_Tabela_Preco As Integer
    Public Property Preco_Unitario As Decimal
    Public Property Quantidade_Saldo As Decimal

    Private _Quantidade_Devolvida As Decimal
    Private _Quantidade_Efetivada As Decimal
    Private _Quantidade_Consignada As Decimal

    Public Property Quantidade_Devolvida As Decimal
        Get
            Return _Quantidade_Devolvida
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Devolvida, value)
            Envia_Propriedade_Alterada("Quantidade_Restante")
        End Set
    End Property

    Public Property Quantidade_Efetivada As Decimal
        Get
            Return _Quantidade_Efetivada
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Efetivada, value)
            Envia_Propriedade_Alterada("Quantidade_Restante")
            Envia_Propriedade_Alterada("Valor_Efetivado")
        End Set
    End Property

    Public Property Quantidade_Consignada As Decimal
        Get
            Return _Quantidade_Consignada
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Consignada, value)
            Envia_Propriedade_Alterada("Quantidade_Restante")
        End Set
    End Property

    ''' <summary>The balance not yet informed as returned, sold or consigned again.</summary>
    Public ReadOnly Property Quantidade_Restante As Decimal
        Get
            Return Quantidade_Saldo - Quantidade_Devolvida - Quantidade_Efetivada - Quantidade_Consignada
        End Get
    End Property

    Public ReadOnly Property Valor_Efetivado As Decimal
        Get
            Return Math.Round(Quantidade_Efetivada * Preco_Unitario, 2)
        End Get
    End Property

    ''' <summary>No quantity may be negative, nor their sum pass the balance.</summary>
    Public Sub Validar_Saldo()
        If Quantidade_Devolvida < 0 OrElse Quantidade_Efetivada < 0 OrElse Quantidade_Consignada < 0 Then
            Throw New S9_Excecao.Consignacao.Saldo_ErradoException(Me, "O produto " & Prod_Serv_Codigo & " ficaria com quantidade negativa.")
        End If
        If Quantidade_Restante < 0 Then
            Throw New S9_Excecao.Consignacao.Saldo_ErradoException(Me, "O produto " & Prod_Serv_Codigo & " tem saldo consignado de " & Quantidade_Saldo.ToString("N2") &
                                                                   " e foram informados " & (Quantidade_Saldo - Quantidade_Restante).ToString("N2") & ".")
        End If
    End Sub

End Class
