Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Usuarios_Ativos: one open session of the program (system, computer, employee, login time).
''' The number of rows of a system is what the licence's user limit is checked against.
''' </summary>
Public Class Usuarios_Ativos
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

    Private _Sistema As String
    ''' <summary>System the session belongs to (the name of a Classe_Usuarios_Ativos.Tipos_Sistema value).</summary>
    Public Property Sistema As String
        Get
            Return _Sistema
        End Get
        Set(value As String)
            SetProperty(_Sistema, value)
        End Set
    End Property

    Private _MAC As String
    ''' <summary>MAC address of the computer of the session.</summary>
    Public Property MAC As String
        Get
            Return _MAC
        End Get
        Set(value As String)
            SetProperty(_MAC, value)
        End Set
    End Property

    Private _Micro As String
    ''' <summary>Name of the computer of the session.</summary>
    Public Property Micro As String
        Get
            Return _Micro
        End Get
        Set(value As String)
            SetProperty(_Micro, value)
        End Set
    End Property

    Private _Usuario As String
    ''' <summary>Nickname of the employee logged in.</summary>
    Public Property Usuario As String
        Get
            Return _Usuario
        End Get
        Set(value As String)
            SetProperty(_Usuario, value)
        End Set
    End Property

    Private _Data_Login As Date
    ''' <summary>When the employee logged in.</summary>
    Public Property Data_Login As Date
        Get
            Return _Data_Login
        End Get
        Set(value As Date)
            SetProperty(_Data_Login, value)
        End Set
    End Property

    Private _Selecionado As Boolean
    ''' <summary>Marked in the list to be disconnected.</summary>
    Public Property Selecionado As Boolean
        Get
            Return _Selecionado
        End Get
        Set(value As Boolean)
            SetProperty(_Selecionado, value)
        End Set
    End Property

End Class
