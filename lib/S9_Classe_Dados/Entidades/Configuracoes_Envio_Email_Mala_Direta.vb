Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Envio_Email_Mala_Direta: a letter (or mass e-mail) kept under its name, its text in
''' RTF with the substitution codes ([Cliente.Nome] ...) the sending replaces for each addressee.
''' </summary>
Public Class Configuracoes_Envio_Email_Mala_Direta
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

    Private _Nome_Configuracao As String
    Public Property Nome_Configuracao As String
        Get
            Return _Nome_Configuracao
        End Get
        Set(value As String)
            SetProperty(_Nome_Configuracao, value)
        End Set
    End Property

    Private _Texto As String
    Public Property Texto As String
        Get
            Return _Texto
        End Get
        Set(value As String)
            SetProperty(_Texto, value)
        End Set
    End Property

End Class
