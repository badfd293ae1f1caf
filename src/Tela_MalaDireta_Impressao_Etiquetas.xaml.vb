Imports System.Windows
Imports JaltaRioControls
''' <summary>
''' Dockable label-printing screen. Its controls are declared in the XAML.
''' </summary>
Public Class Tela_MalaDireta_Impressao_Etiquetas
    Inherits JaltaRioTela_Acoplavel

    Private Sub Tela_MalaDireta_Impressao_Etiquetas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub
End Class
