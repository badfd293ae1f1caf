Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Layout_Impressao_Linhas_Variaveis.
''' </summary>
Public Class Layout_Impressao_Linhas_Variaveis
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

    Private _Angulo As String
    Public Property Angulo As String
        Get
            Return _Angulo
        End Get
        Set(value As String)
            SetProperty(_Angulo, value)
        End Set
    End Property

    Private _Coluna_Inicio As String
    Public Property Coluna_Inicio As String
        Get
            Return _Coluna_Inicio
        End Get
        Set(value As String)
            SetProperty(_Coluna_Inicio, value)
        End Set
    End Property

    Private _Content As String
    Public Property Content As String
        Get
            Return _Content
        End Get
        Set(value As String)
            SetProperty(_Content, value)
        End Set
    End Property

    Private _Fonte_Invertida As String
    Public Property Fonte_Invertida As String
        Get
            Return _Fonte_Invertida
        End Get
        Set(value As String)
            SetProperty(_Fonte_Invertida, value)
        End Set
    End Property

    Private _Fonte_Real_Matricial As String
    Public Property Fonte_Real_Matricial As String
        Get
            Return _Fonte_Real_Matricial
        End Get
        Set(value As String)
            SetProperty(_Fonte_Real_Matricial, value)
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

    Private _IsChecked As String
    Public Property IsChecked As String
        Get
            Return _IsChecked
        End Get
        Set(value As String)
            SetProperty(_IsChecked, value)
        End Set
    End Property

    Private _Italico As String
    Public Property Italico As String
        Get
            Return _Italico
        End Get
        Set(value As String)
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

    Private _Linha As Integer
    Public Property Linha As Integer
        Get
            Return _Linha
        End Get
        Set(value As Integer)
            SetProperty(_Linha, value)
        End Set
    End Property

    Private _Linha_Inicio As String
    Public Property Linha_Inicio As String
        Get
            Return _Linha_Inicio
        End Get
        Set(value As String)
            SetProperty(_Linha_Inicio, value)
        End Set
    End Property

    Private _Negrito As String
    Public Property Negrito As String
        Get
            Return _Negrito
        End Get
        Set(value As String)
            SetProperty(_Negrito, value)
        End Set
    End Property

    Private _Nome_Campo_Banco As String
    Public Property Nome_Campo_Banco As String
        Get
            Return _Nome_Campo_Banco
        End Get
        Set(value As String)
            SetProperty(_Nome_Campo_Banco, value)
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

    Private _Ultima_Linha As Boolean
    Public Property Ultima_Linha As Boolean
        Get
            Return _Ultima_Linha
        End Get
        Set(value As Boolean)
            SetProperty(_Ultima_Linha, value)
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

End Class
