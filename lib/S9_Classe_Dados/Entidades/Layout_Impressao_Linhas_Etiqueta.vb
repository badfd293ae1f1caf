Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Layout_Impressao_Linhas_Etiqueta.
''' </summary>
Public Class Layout_Impressao_Linhas_Etiqueta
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

    Private _Ordem_Layout_Impressao As Integer
    Public Property Ordem_Layout_Impressao As Integer
        Get
            Return _Ordem_Layout_Impressao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Layout_Impressao, value)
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

    Private _Tamanho As String
    Public Property Tamanho As String
        Get
            Return _Tamanho
        End Get
        Set(value As String)
            SetProperty(_Tamanho, value)
        End Set
    End Property

End Class
