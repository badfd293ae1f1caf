Imports System.Windows
Imports System.Windows.Threading

''' <summary>
''' A screen's closing, run later through the dispatcher instead of inside the event that asked for it (e.g. its
''' Antes_Fechar): Metodo runs on the dispatcher of the first element of Elementos (else the application's).
''' </summary>
Public Class Fechar_Tela

    Private ReadOnly _Metodo As Action
    Private ReadOnly _Elementos As Object()

    Public Sub New(Metodo As Action, Optional Elementos As Object() = Nothing)
        _Metodo = Metodo
        _Elementos = If(Elementos, New Object() {})
    End Sub

    ''' <summary>Queues the closing at the highest priority of the dispatcher.</summary>
    Public Sub ExecutePrioridadeAlta()
        Executar(DispatcherPriority.Send)
    End Sub

    Private Sub Executar(Prioridade As DispatcherPriority)
        If _Metodo Is Nothing Then Exit Sub
        Dim Elemento = _Elementos.OfType(Of DispatcherObject)().FirstOrDefault()
        Dim Fila = If(Elemento IsNot Nothing, Elemento.Dispatcher, If(Application.Current IsNot Nothing, Application.Current.Dispatcher, Dispatcher.CurrentDispatcher))
        Fila.BeginInvoke(_Metodo, Prioridade)
    End Sub

End Class
