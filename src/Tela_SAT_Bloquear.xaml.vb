Imports JaltaRioControls
Imports System.Windows

''' <summary>
''' Base class must stay JaltaRioTela_Acoplavel to match the XAML root element.
''' </summary>
Public Class Tela_SAT_Bloquear
    Inherits JaltaRioTela_Acoplavel

    Private ReadOnly _Controlador As New S9_Classes.Classe_SAT_Comando

    Public Sub New()
        InitializeComponent()
        DataContext = _Controlador
    End Sub

    ''' <summary>Asks the branch's SAT to block itself; the device's answer, or why it gave none, is shown.</summary>
    Private Async Sub Bloquear_Click(sender As Object, e As RoutedEventArgs) Handles Bloquear.Click
        Bloquear.IsEnabled = False
        Await _Controlador.Executar(Function(Dispositivo, Codigo) Dispositivo.Bloquear_SAT(Codigo))
        Bloquear.IsEnabled = True
    End Sub

End Class
