Imports System.Threading.Tasks

''' <summary>
''' Runs work of a screen so that an error it raises is caught and handed back instead of thrown.
''' </summary>
Public Module Modulo_Excecao

    ''' <summary>
    ''' Runs the work after the screen has drawn what it just showed (a wait circle ...); the result
    ''' tells whether it raised an error, and which.
    ''' </summary>
    Public Async Function Executar_Funcao_Assincrono(Funcao As Action) As Task(Of Resultado_Execucao)
        Await Task.Yield()
        Try
            Funcao()
            Return New Resultado_Execucao(Nothing)
        Catch ex As Exception
            Return New Resultado_Execucao(ex)
        End Try
    End Function

End Module
