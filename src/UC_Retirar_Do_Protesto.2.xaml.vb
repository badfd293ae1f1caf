Imports System.Windows
Public Class UC_Retirar_Do_Protesto

    Private Sub MeSender_Frame_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Unload_Me()
    End Sub

    Public Sub Unload_Me()

    End Sub

    Dim _Controlador As ViewModel
    Public Property Controlador As ViewModel
        Set(value As ViewModel)
            _Controlador = value
            ' Every embedded child panel receives the same controller, so all of them share one
            ' instance with this screen.
            Manutencao_Titulos.Controlador = value
            Manutencao_Transacoes.Controlador = value
            Extratos_Cartoes_Protestos_Receber.Controlador = value
            Transacao_Detalhe.Controlador = value
        End Set
        Get
            Return _Controlador
        End Get
    End Property
End Class
