Imports System.Threading.Tasks

''' <summary>
''' The DoEvents of a WPF screen: lets the interface finish what it has queued (a screen opening draws itself)
''' before the screen goes on with a lookup.
''' </summary>
Public Class DoEvents

    ''' <summary>Waits Parametros.Tempo ms without holding the interface, then tells whether there is something to
    ''' look for: an empty value means the user left (Esc) while the screen was loading.</summary>
    Public Shared Async Function HackDoEvents(Of T)(Parametros As HackDoEvents.DoEventsParams(Of T)) As Task(Of Boolean)
        Await Task.Delay(Math.Max(Parametros.Tempo, 0))
        Return Parametros.Valor IsNot Nothing AndAlso Not String.IsNullOrEmpty(Parametros.Valor.ToString())
    End Function

End Class
