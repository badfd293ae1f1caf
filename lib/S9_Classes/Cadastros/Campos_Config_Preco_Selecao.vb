Imports JaltaRio_Classe_Dados

''' <summary>
''' A column that the price list may print: a field of the product (Campo, the property of the printed row) or the
''' prices of a price table (Ordem_Tabela_Precos, 0 for a field), with the name shown (Nome_Campo), its group
''' (Descritivo_Pai), whether it is marked to print (Selecionado), its width in cm (Largura) and position, and whether it
''' passes the width of the paper (Apresentar_Erro_Numero_Caracteres).
''' </summary>
Public Class Campos_Config_Preco_Selecao
    Inherits BindableBase

    Public Property Ordem_Tabela_Precos As Integer
    Public Property Nome_Campo As String
    Public Property Campo As String
    Public Property Descritivo_Pai As String

    Public ReadOnly Property Descritivo As String
        Get
            Return Nome_Campo
        End Get
    End Property

    Private _Selecionado As Boolean
    Public Property Selecionado As Boolean
        Get
            Return _Selecionado
        End Get
        Set(value As Boolean)
            SetProperty(_Selecionado, value)
        End Set
    End Property

    Private _Largura As Decimal
    Public Property Largura As Decimal
        Get
            Return _Largura
        End Get
        Set(value As Decimal)
            SetProperty(_Largura, value)
        End Set
    End Property

    Public Property Posicao As Integer

    Private _Apresentar_Erro_Numero_Caracteres As Boolean
    Public Property Apresentar_Erro_Numero_Caracteres As Boolean
        Get
            Return _Apresentar_Erro_Numero_Caracteres
        End Get
        Set(value As Boolean)
            SetProperty(_Apresentar_Erro_Numero_Caracteres, value)
        End Set
    End Property

    ''' <summary>The lists show the field by its name.</summary>
    Public Overrides Function ToString() As String
        Return Nome_Campo
    End Function
End Class
