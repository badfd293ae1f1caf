Imports System.Windows
Imports JaltaRio_Classe_Dados

''' <summary>
''' Controller of the system and database information screen: the screen's progress bars show
''' while the information is being read.
''' </summary>
Public Class Classe_Informacoes_Sistema_BD
    Inherits BindableBase

    Private _ExibirBarraProgresso As Visibility = Visibility.Collapsed
    Public Property ExibirBarraProgresso As Visibility
        Get
            Return _ExibirBarraProgresso
        End Get
        Set(value As Visibility)
            SetProperty(_ExibirBarraProgresso, value)
        End Set
    End Property

End Class
