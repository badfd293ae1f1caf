Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Grupos_Passos_Cobranca: the collection steps of one kind of account (Tipo, its code) in a branch; its steps are Grupos_Passos_Cobranca_Itens.
''' </summary>
Public Class Grupos_Passos_Cobranca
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

End Class
