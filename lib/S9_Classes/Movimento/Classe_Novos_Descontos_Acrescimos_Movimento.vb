Imports JaltaRio_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The new discount (or surcharge, Acrescimo) typed on the discount and surcharge screen, for the
''' products, the services and the whole movement: each as a percentage or a value of its original
''' total (the total without discount, less the part left out of it, Desconsiderado), one giving the
''' other and the new total. A negative one, a discount over 100 % or over the total is refused.
''' </summary>
Public Class Classe_Novos_Descontos_Acrescimos_Movimento
    Inherits BindableBase

    Private ReadOnly _Acrescimo As Boolean

    Public Sub New(Acrescimo As Boolean)
        _Acrescimo = Acrescimo
    End Sub

    ''' <summary>True for a surcharge, False for a discount.</summary>
    Public ReadOnly Property Acrescimo As Boolean
        Get
            Return _Acrescimo
        End Get
    End Property

#Region "Produto"

    Private _Preco_Total_Prod_Original As Decimal
    Private _Preco_Total_Prod_Desconsiderado As Decimal
    Private _Novo_Desc_Acr_Percentual_Prod As Decimal
    Private _Novo_Desc_Acr_Valor_Prod As Decimal
    Private _Novo_Preco_Total_Prod As Decimal

    ''' <summary>The total of produtos the new value applies to (without discount or surcharge).</summary>
    Public Property Preco_Total_Prod_Original As Decimal
        Get
            Return _Preco_Total_Prod_Original
        End Get
        Set(value As Decimal)
            _Preco_Total_Prod_Original = value
            _Novo_Desc_Acr_Valor_Prod = Valor_Do_Percentual(value, _Novo_Desc_Acr_Percentual_Prod)
            Atualiza_Prod()
        End Set
    End Property

    ''' <summary>The part of the total of produtos left out of the discount (promotional items).</summary>
    Public Property Preco_Total_Prod_Desconsiderado As Decimal
        Get
            Return _Preco_Total_Prod_Desconsiderado
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Prod_Desconsiderado, value)
        End Set
    End Property

    Public Property Novo_Desc_Acr_Percentual_Prod As Decimal
        Get
            Return _Novo_Desc_Acr_Percentual_Prod
        End Get
        Set(value As Decimal)
            Validar_Percentual(value, "Produto")
            _Novo_Desc_Acr_Percentual_Prod = value
            _Novo_Desc_Acr_Valor_Prod = Valor_Do_Percentual(_Preco_Total_Prod_Original, value)
            Atualiza_Prod()
        End Set
    End Property

    Public Property Novo_Desc_Acr_Valor_Prod As Decimal
        Get
            Return _Novo_Desc_Acr_Valor_Prod
        End Get
        Set(value As Decimal)
            Validar_Valor(value, _Preco_Total_Prod_Original, "Produto")
            _Novo_Desc_Acr_Valor_Prod = value
            _Novo_Desc_Acr_Percentual_Prod = Percentual_Do_Valor(_Preco_Total_Prod_Original, value)
            Atualiza_Prod()
        End Set
    End Property

    ''' <summary>The total of produtos with the new discount or surcharge.</summary>
    Public Property Novo_Preco_Total_Prod As Decimal
        Get
            Return _Novo_Preco_Total_Prod
        End Get
        Set(value As Decimal)
            SetProperty(_Novo_Preco_Total_Prod, value)
        End Set
    End Property

    Private Sub Atualiza_Prod()
        Novo_Preco_Total_Prod = Novo_Total(_Preco_Total_Prod_Original, _Novo_Desc_Acr_Valor_Prod)
        Envia_Propriedade_Alterada("Preco_Total_Prod_Original")
        Envia_Propriedade_Alterada("Novo_Desc_Acr_Percentual_Prod")
        Envia_Propriedade_Alterada("Novo_Desc_Acr_Valor_Prod")
        Envia_Propriedade_Alterada("Desconto_Porc_Novo")
        Envia_Propriedade_Alterada("Acrescimo_Porc_Novo")
    End Sub

#End Region

#Region "Serviço"

    Private _Preco_Total_Serv_Original As Decimal
    Private _Preco_Total_Serv_Desconsiderado As Decimal
    Private _Novo_Desc_Acr_Percentual_Serv As Decimal
    Private _Novo_Desc_Acr_Valor_Serv As Decimal
    Private _Novo_Preco_Total_Serv As Decimal

    ''' <summary>The total of serviços the new value applies to (without discount or surcharge).</summary>
    Public Property Preco_Total_Serv_Original As Decimal
        Get
            Return _Preco_Total_Serv_Original
        End Get
        Set(value As Decimal)
            _Preco_Total_Serv_Original = value
            _Novo_Desc_Acr_Valor_Serv = Valor_Do_Percentual(value, _Novo_Desc_Acr_Percentual_Serv)
            Atualiza_Serv()
        End Set
    End Property

    ''' <summary>The part of the total of serviços left out of the discount (promotional items).</summary>
    Public Property Preco_Total_Serv_Desconsiderado As Decimal
        Get
            Return _Preco_Total_Serv_Desconsiderado
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Serv_Desconsiderado, value)
        End Set
    End Property

    Public Property Novo_Desc_Acr_Percentual_Serv As Decimal
        Get
            Return _Novo_Desc_Acr_Percentual_Serv
        End Get
        Set(value As Decimal)
            Validar_Percentual(value, "Serviço")
            _Novo_Desc_Acr_Percentual_Serv = value
            _Novo_Desc_Acr_Valor_Serv = Valor_Do_Percentual(_Preco_Total_Serv_Original, value)
            Atualiza_Serv()
        End Set
    End Property

    Public Property Novo_Desc_Acr_Valor_Serv As Decimal
        Get
            Return _Novo_Desc_Acr_Valor_Serv
        End Get
        Set(value As Decimal)
            Validar_Valor(value, _Preco_Total_Serv_Original, "Serviço")
            _Novo_Desc_Acr_Valor_Serv = value
            _Novo_Desc_Acr_Percentual_Serv = Percentual_Do_Valor(_Preco_Total_Serv_Original, value)
            Atualiza_Serv()
        End Set
    End Property

    ''' <summary>The total of serviços with the new discount or surcharge.</summary>
    Public Property Novo_Preco_Total_Serv As Decimal
        Get
            Return _Novo_Preco_Total_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Novo_Preco_Total_Serv, value)
        End Set
    End Property

    Private Sub Atualiza_Serv()
        Novo_Preco_Total_Serv = Novo_Total(_Preco_Total_Serv_Original, _Novo_Desc_Acr_Valor_Serv)
        Envia_Propriedade_Alterada("Preco_Total_Serv_Original")
        Envia_Propriedade_Alterada("Novo_Desc_Acr_Percentual_Serv")
        Envia_Propriedade_Alterada("Novo_Desc_Acr_Valor_Serv")
        Envia_Propriedade_Alterada("Desconto_Porc_Novo")
        Envia_Propriedade_Alterada("Acrescimo_Porc_Novo")
    End Sub

#End Region

#Region "Geral"

    Private _Preco_Total_Geral_Original As Decimal
    Private _Preco_Total_Geral_Desconsiderado As Decimal
    Private _Novo_Desc_Acr_Percentual_Geral As Decimal
    Private _Novo_Desc_Acr_Valor_Geral As Decimal
    Private _Novo_Preco_Total_Geral As Decimal

    ''' <summary>The total of o total the new value applies to (without discount or surcharge).</summary>
    Public Property Preco_Total_Geral_Original As Decimal
        Get
            Return _Preco_Total_Geral_Original
        End Get
        Set(value As Decimal)
            _Preco_Total_Geral_Original = value
            _Novo_Desc_Acr_Valor_Geral = Valor_Do_Percentual(value, _Novo_Desc_Acr_Percentual_Geral)
            Atualiza_Geral()
        End Set
    End Property

    ''' <summary>The part of the total of o total left out of the discount (promotional items).</summary>
    Public Property Preco_Total_Geral_Desconsiderado As Decimal
        Get
            Return _Preco_Total_Geral_Desconsiderado
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Geral_Desconsiderado, value)
        End Set
    End Property

    Public Property Novo_Desc_Acr_Percentual_Geral As Decimal
        Get
            Return _Novo_Desc_Acr_Percentual_Geral
        End Get
        Set(value As Decimal)
            Validar_Percentual(value, "Geral")
            _Novo_Desc_Acr_Percentual_Geral = value
            _Novo_Desc_Acr_Valor_Geral = Valor_Do_Percentual(_Preco_Total_Geral_Original, value)
            Atualiza_Geral()
        End Set
    End Property

    Public Property Novo_Desc_Acr_Valor_Geral As Decimal
        Get
            Return _Novo_Desc_Acr_Valor_Geral
        End Get
        Set(value As Decimal)
            Validar_Valor(value, _Preco_Total_Geral_Original, "Geral")
            _Novo_Desc_Acr_Valor_Geral = value
            _Novo_Desc_Acr_Percentual_Geral = Percentual_Do_Valor(_Preco_Total_Geral_Original, value)
            Atualiza_Geral()
        End Set
    End Property

    ''' <summary>The total of o total with the new discount or surcharge.</summary>
    Public Property Novo_Preco_Total_Geral As Decimal
        Get
            Return _Novo_Preco_Total_Geral
        End Get
        Set(value As Decimal)
            SetProperty(_Novo_Preco_Total_Geral, value)
        End Set
    End Property

    Private Sub Atualiza_Geral()
        Novo_Preco_Total_Geral = Novo_Total(_Preco_Total_Geral_Original, _Novo_Desc_Acr_Valor_Geral)
        Envia_Propriedade_Alterada("Preco_Total_Geral_Original")
        Envia_Propriedade_Alterada("Novo_Desc_Acr_Percentual_Geral")
        Envia_Propriedade_Alterada("Novo_Desc_Acr_Valor_Geral")
        Envia_Propriedade_Alterada("Desconto_Porc_Novo")
        Envia_Propriedade_Alterada("Acrescimo_Porc_Novo")
    End Sub

#End Region

#Region "Percentuais do movimento"

    ''' <summary>The discount percentage the movement had before (0 when none).</summary>
    Public Property Desconto_Porc_Antigo As Decimal

    ''' <summary>The surcharge percentage the movement had before (0 when none).</summary>
    Public Property Acrescimo_Porc_Antigo As Decimal

    ''' <summary>The discount percentage the new values give the whole movement (0 for a surcharge).</summary>
    Public ReadOnly Property Desconto_Porc_Novo As Decimal
        Get
            Return If(_Acrescimo, 0D, Percentual_Total())
        End Get
    End Property

    ''' <summary>The surcharge percentage the new values give the whole movement (0 for a discount).</summary>
    Public ReadOnly Property Acrescimo_Porc_Novo As Decimal
        Get
            Return If(_Acrescimo, Percentual_Total(), 0D)
        End Get
    End Property

    Private Function Percentual_Total() As Decimal
        Dim Base = If(_Preco_Total_Geral_Original <> 0, _Preco_Total_Geral_Original, _Preco_Total_Prod_Original + _Preco_Total_Serv_Original)
        Return Percentual_Do_Valor(Base, _Novo_Desc_Acr_Valor_Prod + _Novo_Desc_Acr_Valor_Serv + _Novo_Desc_Acr_Valor_Geral)
    End Function

#End Region

#Region "Cálculos"

    ''' <summary>The value of a percentage of a total, in cents.</summary>
    Public Shared Function Valor_Do_Percentual(Total As Decimal, Percentual As Decimal) As Decimal
        Return Math.Round(Total * Percentual / 100D, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>The percentage a value is of a total (0 for a total of 0).</summary>
    Public Shared Function Percentual_Do_Valor(Total As Decimal, Valor As Decimal) As Decimal
        If Total = 0 Then Return 0D
        Return Math.Round(Valor * 100D / Total, 4, MidpointRounding.AwayFromZero)
    End Function

    Private Function Novo_Total(Original As Decimal, Valor As Decimal) As Decimal
        Return If(_Acrescimo, Original + Valor, Original - Valor)
    End Function

    Private Sub Validar_Percentual(Percentual As Decimal, Grupo As String)
        If Percentual < 0 Then Throw New Campo_Incorreto("Desconto Incorreto " & Grupo, "O percentual não pode ser negativo.")
        If Not _Acrescimo AndAlso Percentual > 100 Then Throw New Campo_Incorreto("Desconto Incorreto " & Grupo, "O desconto não pode passar de 100%.")
    End Sub

    Private Sub Validar_Valor(Valor As Decimal, Original As Decimal, Grupo As String)
        If Valor < 0 Then Throw New Campo_Incorreto("Desconto Incorreto " & Grupo, "O valor não pode ser negativo.")
        If Not _Acrescimo AndAlso Valor > Original Then Throw New Campo_Incorreto("Desconto Incorreto " & Grupo, "O desconto não pode passar do total.")
    End Sub

#End Region

End Class
