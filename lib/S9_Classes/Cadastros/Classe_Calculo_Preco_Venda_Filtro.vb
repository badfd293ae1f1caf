Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The choices of a selling-price calculation: the price list the prices are taken from (Ordem_Tabela_Preco_Original),
''' the one the new prices are written to (Ordem_Tabela_Preco_Destino, another list) and the amount the new prices are
''' rounded to (Valor_Arredondar_Tabela_Preco, e.g. 0.05: to the nearest five cents).
''' </summary>
Public Class Classe_Calculo_Preco_Venda_Filtro
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Arredondamento_Padrao As Decimal = 0.01D

    Private _Ordem_Tabela_Preco_Original As Integer
    Private _Ordem_Tabela_Preco_Destino As Integer
    Private _Valor_Arredondar_Tabela_Preco As Decimal = Arredondamento_Padrao
    Private _Calculando As Boolean

    Public Property Ordem_Tabela_Preco_Original As Integer
        Get
            Return _Ordem_Tabela_Preco_Original
        End Get
        Set(value As Integer)
            If value <> 0 AndAlso value = _Ordem_Tabela_Preco_Destino Then Throw New Campo_Incorreto("Tabela de Preço Original", "A tabela de preço original deve ser diferente da tabela de destino.")
            SetProperty(_Ordem_Tabela_Preco_Original, value)
            Envia_Propriedade_Alterada("Tabela_Destino_Habilitada")
        End Set
    End Property

    Public Property Ordem_Tabela_Preco_Destino As Integer
        Get
            Return _Ordem_Tabela_Preco_Destino
        End Get
        Set(value As Integer)
            If value <> 0 AndAlso value = _Ordem_Tabela_Preco_Original Then Throw New Campo_Incorreto("Tabela de Preço Destino", "A tabela de destino deve ser diferente da tabela de preço original.")
            SetProperty(_Ordem_Tabela_Preco_Destino, value)
        End Set
    End Property

    Public Property Valor_Arredondar_Tabela_Preco As Decimal
        Get
            Return _Valor_Arredondar_Tabela_Preco
        End Get
        Set(value As Decimal)
            If value < 0 Then Throw New Campo_Incorreto("Arredondamento", "O valor de arredondamento não pode ser negativo.")
            SetProperty(_Valor_Arredondar_Tabela_Preco, value)
        End Set
    End Property

    ''' <summary>A calculation is running: the lists cannot be changed meanwhile.</summary>
    Public Property Calculando As Boolean
        Get
            Return _Calculando
        End Get
        Set(value As Boolean)
            SetProperty(_Calculando, value)
            Envia_Propriedade_Alterada("Tabela_Origem_Habilitada")
            Envia_Propriedade_Alterada("Tabela_Destino_Habilitada")
        End Set
    End Property

    Public ReadOnly Property Tabela_Origem_Habilitada As Boolean
        Get
            Return Not Calculando
        End Get
    End Property

    ''' <summary>The destination is chosen once the original list is.</summary>
    Public ReadOnly Property Tabela_Destino_Habilitada As Boolean
        Get
            Return Not Calculando AndAlso Ordem_Tabela_Preco_Original <> 0
        End Get
    End Property

    ''' <summary>Rounds Valor to the nearest multiple of Valor_Arredondar_Tabela_Preco (to cents when none).</summary>
    Public Function Arredondar(Valor As Decimal) As Decimal
        Dim Passo = If(Valor_Arredondar_Tabela_Preco > 0, Valor_Arredondar_Tabela_Preco, Arredondamento_Padrao)
        Return Math.Round(Math.Round(Valor / Passo, MidpointRounding.AwayFromZero) * Passo, 2, MidpointRounding.AwayFromZero)
    End Function

    Public Sub Limpar_Propriedades()
        _Ordem_Tabela_Preco_Destino = 0
        _Ordem_Tabela_Preco_Original = 0
        _Valor_Arredondar_Tabela_Preco = Arredondamento_Padrao
        Envia_Propriedade_Alterada("Ordem_Tabela_Preco_Original")
        Envia_Propriedade_Alterada("Ordem_Tabela_Preco_Destino")
        Envia_Propriedade_Alterada("Valor_Arredondar_Tabela_Preco")
        Envia_Propriedade_Alterada("Tabela_Destino_Habilitada")
    End Sub

End Class
