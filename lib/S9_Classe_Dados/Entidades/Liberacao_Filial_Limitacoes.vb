Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Liberacao_Filial_Limitacoes: one licence a branch release grants (a module and how many
''' users or computers may use it).
''' </summary>
Public Class Liberacao_Filial_Limitacoes
    Inherits BindableBase

    Private _Ordem As Integer
    ''' <summary>Key of the row.</summary>
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Ordem_Liberacao_Filial As Integer
    ''' <summary>The release (Liberacao_Filial.Ordem) it belongs to.</summary>
    Public Property Ordem_Liberacao_Filial As Integer
        Get
            Return _Ordem_Liberacao_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Liberacao_Filial, value)
        End Set
    End Property

    Private _Modulo As Integer
    ''' <summary>The module licensed (Modulos code).</summary>
    Public Property Modulo As Integer
        Get
            Return _Modulo
        End Get
        Set(value As Integer)
            SetProperty(_Modulo, value)
        End Set
    End Property

    Private _Quantidade As Integer
    ''' <summary>How many may use it.</summary>
    Public Property Quantidade As Integer
        Get
            Return _Quantidade
        End Get
        Set(value As Integer)
            SetProperty(_Quantidade, value)
        End Set
    End Property

End Class
