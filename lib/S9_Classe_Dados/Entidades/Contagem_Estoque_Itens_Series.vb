Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contagem_Estoque_Itens_Series.
''' </summary>
Public Class Contagem_Estoque_Itens_Series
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

End Class
