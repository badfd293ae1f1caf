' Holds a dwg_CADIMP_Dados_Impressora in vw. Its Loaded and Unloaded handlers have empty bodies.
Imports System.Windows
Public Class UC_Parametros_Impressora_Dados_Impressora

    Private Async Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    Private Sub UC_Dados_Impressora_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub

    ''' <summary>
    ''' The setter stores the value without notifying, so bindings are not told when it is replaced.
    ''' </summary>
    Dim _vw As dwg_CADIMP_Dados_Impressora
    Property vw As dwg_CADIMP_Dados_Impressora
        Set(value As dwg_CADIMP_Dados_Impressora)
            _vw = value
        End Set
        Get
            Return _vw
        End Get
    End Property

End Class
