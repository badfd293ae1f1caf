Imports System.Threading.Tasks

''' <summary>Waiting for work a screen started on another thread.</summary>
Public Module Tarefas

    ''' <summary>Waits for the work without holding the screen (an error of the work is thrown here).</summary>
    Public Async Function Await_Util(Tarefa As Task) As Task
        If Tarefa Is Nothing Then Return
        Await Tarefa.ConfigureAwait(True)
    End Function

End Module
