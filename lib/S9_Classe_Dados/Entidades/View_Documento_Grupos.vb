Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Documento_Grupos.
''' </summary>
Public Class View_Documento_Grupos
    Inherits BindableBase
    Implements ITipoDetalhe_Grupo

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Ordem_Grupo As Integer
    Public Property Ordem_Grupo As Integer Implements ITipoDetalhe_Grupo.Ordem_Grupo
        Get
            Return _Ordem_Grupo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo, value)
        End Set
    End Property

End Class
