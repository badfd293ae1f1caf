Imports JaltaRioControls

Public Class Tela_SAT_Desbloquear : Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Builds the unlock view's layout; no handlers are attached here.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'Este Chamado é requerido pelo Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call. 
        DataContext = _Controlador

    End Sub

    Private ReadOnly _Controlador As New S9_Classes.Classe_SAT_Comando

    ''' <summary>Asks the branch's SAT to unblock itself; the device's answer, or why it gave none, is shown.</summary>
    Private Async Sub B_Desbloquear_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Desbloquear.Click
        B_Desbloquear.IsEnabled = False
        Await _Controlador.Executar(Function(Dispositivo, Codigo) Dispositivo.Desbloquear_SAT(Codigo))
        B_Desbloquear.IsEnabled = True
    End Sub


End Class
