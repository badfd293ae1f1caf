Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Compromissos: an appointment of an employee (Ordem_Funcionario) from Hora_Inicial to
''' Hora_Final. Appointments repeated from one another share Ordem_Repeticao. The calendar reads and moves the hours
''' of the day through Hora_Inicial_TimeSpan / Hora_Final_TimeSpan.
''' </summary>
Public Class View_Compromissos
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

    Private _Assunto As String
    Public Property Assunto As String
        Get
            Return _Assunto
        End Get
        Set(value As String)
            SetProperty(_Assunto, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Hora_Inicial As Date?
    Public Property Hora_Inicial As Date?
        Get
            Return _Hora_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Hora_Inicial, value)
        End Set
    End Property

    Private _Hora_Final As Date?
    Public Property Hora_Final As Date?
        Get
            Return _Hora_Final
        End Get
        Set(value As Date?)
            SetProperty(_Hora_Final, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Ordem_Repeticao As Integer
    Public Property Ordem_Repeticao As Integer
        Get
            Return _Ordem_Repeticao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Repeticao, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Cadastro As Integer
    Public Property Ordem_Funcionario_Cadastro As Integer
        Get
            Return _Ordem_Funcionario_Cadastro
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Cadastro, value)
        End Set
    End Property

    Private _Data_Cadastro As Date
    Public Property Data_Cadastro As Date
        Get
            Return _Data_Cadastro
        End Get
        Set(value As Date)
            SetProperty(_Data_Cadastro, value)
        End Set
    End Property

    ''' <summary>The starting hour of the day (the calendar moves the appointment by it).</summary>
    <NotMapped>
    Public Property Hora_Inicial_TimeSpan As TimeSpan?
        Get
            Return If(Hora_Inicial.HasValue, Hora_Inicial.Value.TimeOfDay, CType(Nothing, TimeSpan?))
        End Get
        Set(value As TimeSpan?)
            If value.HasValue AndAlso Hora_Inicial.HasValue Then Hora_Inicial = Hora_Inicial.Value.Date + value.Value
        End Set
    End Property

    ''' <summary>The ending hour of the day.</summary>
    <NotMapped>
    Public Property Hora_Final_TimeSpan As TimeSpan?
        Get
            Return If(Hora_Final.HasValue, Hora_Final.Value.TimeOfDay, CType(Nothing, TimeSpan?))
        End Get
        Set(value As TimeSpan?)
            If value.HasValue AndAlso Hora_Final.HasValue Then Hora_Final = Hora_Final.Value.Date + value.Value
        End Set
    End Property

    ''' <summary>The starting day: another day moves the appointment (its end too), its hours kept.</summary>
    <NotMapped>
    Public Property Data_Inicial As Date?
        Get
            Return Hora_Inicial?.Date
        End Get
        Set(value As Date?)
            If Not value.HasValue OrElse Not Hora_Inicial.HasValue Then Exit Property
            Dim Dias = (value.Value.Date - Hora_Inicial.Value.Date).Days
            Hora_Inicial = Hora_Inicial.Value.AddDays(Dias)
            If Hora_Final.HasValue Then Hora_Final = Hora_Final.Value.AddDays(Dias)
            Envia_Propriedade_Alterada("Data_Final")
        End Set
    End Property

    ''' <summary>The ending day, its hour kept.</summary>
    <NotMapped>
    Public Property Data_Final As Date?
        Get
            Return Hora_Final?.Date
        End Get
        Set(value As Date?)
            If value.HasValue AndAlso Hora_Final.HasValue Then Hora_Final = value.Value.Date + Hora_Final.Value.TimeOfDay
        End Set
    End Property

End Class
