Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Licencas: a licence informed for a module sold apart (TEF, bridge server ...) or the network.
''' </summary>
Public Class Licencas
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

    Private _Licenca_Tipo As String
    ''' <summary>Kind of licence (the module it opens, or the network licence).</summary>
    Public Property Licenca_Tipo As String
        Get
            Return _Licenca_Tipo
        End Get
        Set(value As String)
            SetProperty(_Licenca_Tipo, value)
        End Set
    End Property

    Private _Licenca_Serie As String
    ''' <summary>Serial number of the licence.</summary>
    Public Property Licenca_Serie As String
        Get
            Return _Licenca_Serie
        End Get
        Set(value As String)
            SetProperty(_Licenca_Serie, value)
        End Set
    End Property

    Private _Licenca_Numero As String
    ''' <summary>Check digit of the serial number.</summary>
    Public Property Licenca_Numero As String
        Get
            Return _Licenca_Numero
        End Get
        Set(value As String)
            SetProperty(_Licenca_Numero, value)
        End Set
    End Property

End Class
