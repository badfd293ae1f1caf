''' <summary>Work a screen runs off its own thread.</summary>
Public Module Modulo_Processos

    ''' <summary>Runs Processo with Parametro on another thread; awaiting it gives its result.</summary>
    Public Function Thread_Executa_Processo(Of T, TResultado)(Processo As Func(Of T, TResultado), Parametro As T) As Task(Of TResultado)
        Return Task.Run(Function() Processo(Parametro))
    End Function

End Module
