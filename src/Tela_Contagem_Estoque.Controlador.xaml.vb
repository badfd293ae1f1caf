Imports System.Windows
Partial Public Class Tela_Contagem_Estoque
    Implements ITela_Edicao_Local


    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub


    ''' <summary>
    ''' variavel para armazenar a instancia do formulario usado para 
    ''' entrar em outras telas
    ''' </summary>
    Dim _Controlador As ViewModel
    ''' <summary>
    ''' The controller is only stored. This setter passes it to no child control.
    ''' </summary>
    Public Property Controlador() As ViewModel
        Set(value As ViewModel)
            _Controlador = value

        End Set
        Get
            Return _Controlador
        End Get
    End Property


End Class
