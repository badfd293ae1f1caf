Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Configuracoes_Tabelas_Divisao.
''' </summary>
Public Class View_Configuracoes_Tabelas_Divisao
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
