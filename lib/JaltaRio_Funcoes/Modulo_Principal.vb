Imports System.Threading.Tasks

Public Module Modulo_Principal

    ''' <summary>
    ''' Runs Funcao on a worker thread; the caller awaits it.
    ''' </summary>
    Public Function Chama_Funcao_Assync(Funcao As Action) As Task
        If Funcao Is Nothing Then Return Task.FromResult(0)
        Return Task.Run(Funcao)
    End Function

    ''' <summary>
    ''' Runs Funcao on a worker thread; the caller awaits it.
    ''' </summary>
    Public Function Chama_Funcao_Assync(Funcao As Assinatura_Funcao) As Task
        If Funcao Is Nothing Then Return Task.FromResult(0)
        Return Task.Run(New Action(AddressOf Funcao.Invoke))
    End Function

End Module
