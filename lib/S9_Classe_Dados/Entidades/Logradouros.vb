Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Logradouros.
''' </summary>
Public Class Logradouros
    Inherits Logradouros_Detalhe

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

End Class
