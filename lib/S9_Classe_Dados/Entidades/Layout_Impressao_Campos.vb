Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Layout_Impressao_Campos.
''' </summary>
Public Class Layout_Impressao_Campos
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

    Private _Altura As Decimal
    Public Property Altura As Decimal
        Get
            Return _Altura
        End Get
        Set(value As Decimal)
            SetProperty(_Altura, value)
        End Set
    End Property

    Private _Borda_Arredondada As Boolean
    Public Property Borda_Arredondada As Boolean
        Get
            Return _Borda_Arredondada
        End Get
        Set(value As Boolean)
            SetProperty(_Borda_Arredondada, value)
        End Set
    End Property

    Private _Campo_Banco As String
    Public Property Campo_Banco As String
        Get
            Return _Campo_Banco
        End Get
        Set(value As String)
            SetProperty(_Campo_Banco, value)
        End Set
    End Property

    Private _Campo_Nome As String
    Public Property Campo_Nome As String
        Get
            Return _Campo_Nome
        End Get
        Set(value As String)
            SetProperty(_Campo_Nome, value)
        End Set
    End Property

    Private _Coluna As String
    Public Property Coluna As String
        Get
            Return _Coluna
        End Get
        Set(value As String)
            SetProperty(_Coluna, value)
        End Set
    End Property

    Private _Cor_Fonte_Invertida As Boolean
    Public Property Cor_Fonte_Invertida As Boolean
        Get
            Return _Cor_Fonte_Invertida
        End Get
        Set(value As Boolean)
            SetProperty(_Cor_Fonte_Invertida, value)
        End Set
    End Property

    Private _Fonte As String
    Public Property Fonte As String
        Get
            Return _Fonte
        End Get
        Set(value As String)
            SetProperty(_Fonte, value)
        End Set
    End Property

    Private _Grupo_Layout As String
    Public Property Grupo_Layout As String
        Get
            Return _Grupo_Layout
        End Get
        Set(value As String)
            SetProperty(_Grupo_Layout, value)
        End Set
    End Property

    Private _Imagem As String
    Public Property Imagem As String
        Get
            Return _Imagem
        End Get
        Set(value As String)
            SetProperty(_Imagem, value)
        End Set
    End Property

    Private _Italico As Boolean
    Public Property Italico As Boolean
        Get
            Return _Italico
        End Get
        Set(value As Boolean)
            SetProperty(_Italico, value)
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

    Private _Linha As String
    Public Property Linha As String
        Get
            Return _Linha
        End Get
        Set(value As String)
            SetProperty(_Linha, value)
        End Set
    End Property

    Private _Negrito As Boolean
    Public Property Negrito As Boolean
        Get
            Return _Negrito
        End Get
        Set(value As Boolean)
            SetProperty(_Negrito, value)
        End Set
    End Property

    Private _Ordem_Layout_Impressao As Integer
    Public Property Ordem_Layout_Impressao As Integer
        Get
            Return _Ordem_Layout_Impressao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Layout_Impressao, value)
        End Set
    End Property

    Private _Orientacao As String
    Public Property Orientacao As String
        Get
            Return _Orientacao
        End Get
        Set(value As String)
            SetProperty(_Orientacao, value)
        End Set
    End Property

    Private _Tabela_Banco As String
    Public Property Tabela_Banco As String
        Get
            Return _Tabela_Banco
        End Get
        Set(value As String)
            SetProperty(_Tabela_Banco, value)
        End Set
    End Property

    Private _Tamanho_Fonte As String
    Public Property Tamanho_Fonte As String
        Get
            Return _Tamanho_Fonte
        End Get
        Set(value As String)
            SetProperty(_Tamanho_Fonte, value)
        End Set
    End Property

    Private _Tipo_Campo As String
    Public Property Tipo_Campo As String
        Get
            Return _Tipo_Campo
        End Get
        Set(value As String)
            SetProperty(_Tipo_Campo, value)
        End Set
    End Property

End Class
