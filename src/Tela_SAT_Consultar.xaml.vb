''' <summary>
''' Shows the device's query messages: on opening it asks the branch's SAT whether it is in operation (ConsultarSAT)
''' and shows its answer, or why it gave none.
''' </summary>
Public Class Tela_SAT_Consultar
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private ReadOnly _Controlador As New S9_Classes.Classe_SAT_Comando

    Public Sub New()
        MyBase.New
        InitializeComponent()
        DataContext = _Controlador
    End Sub

    Private _Consultou As Boolean

    Private Async Sub Tela_SAT_Consultar_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If _Consultou Then Exit Sub
        _Consultou = True
        Await _Controlador.Executar(Function(Dispositivo, Codigo) Dispositivo.Consultar_SAT())
    End Sub
End Class
