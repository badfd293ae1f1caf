' Runs Pesquisar_Mensagens_Nao_lidas through a message handler on load and disconnects it on
' unload. It uses a Classe_Aviso_Mensagens_Nao_Lidas as controller.
Imports System.Windows
Imports S9_Classes
Public Class UC_Mensagens_Nao_Lidas

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Mensagens_Nao_lidas()
    End Sub

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()

    End Sub

    WithEvents Handles_Mensagens As New Handles_Mensagens


    ''' <summary>
    ''' This value is copied into the handler at each Loaded, so a value set after loading reaches
    ''' the handler only on the next load.
    ''' </summary>
    Dim _Controlador As S9_Classes.Classe_Aviso_Mensagens_Nao_Lidas
    Public Property Controlador As S9_Classes.Classe_Aviso_Mensagens_Nao_Lidas
        Set(value As S9_Classes.Classe_Aviso_Mensagens_Nao_Lidas)
            _Controlador = value

        End Set
        Get
            Return _Controlador
        End Get
    End Property

End Class
