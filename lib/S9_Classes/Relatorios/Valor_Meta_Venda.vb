Imports JaltaRio_Classe_Dados

''' <summary>A value of the sales goals report that its screen shows and lets change (Valor_Salvar): a day, a count, a flag.</summary>
Public Class Valor_Meta_Venda
    Inherits BindableBase

    Private _Valor_Salvar As Object
    Public Property Valor_Salvar As Object
        Get
            Return _Valor_Salvar
        End Get
        Set(value As Object)
            SetProperty(_Valor_Salvar, value)
        End Set
    End Property

End Class
