Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Remarcacao_Precos_Regras.
''' </summary>
Public Class View_Remarcacao_Precos_Regras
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
