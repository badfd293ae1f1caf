Imports JaltaRio_Funcoes
Imports Xunit

Public Class DoEvents_Testes

    <Fact>
    Public Async Function Uma_Busca_Sem_Valor_Nao_Segue() As Threading.Tasks.Task
        Assert.True(Await DoEvents.HackDoEvents(New HackDoEvents.DoEventsParams(Of Object)(12, 0, 1)))
        ' Esc while the screen loaded leaves nothing to look for.
        Assert.False(Await DoEvents.HackDoEvents(New HackDoEvents.DoEventsParams(Of Object)("", 0, 1)))
        Assert.False(Await DoEvents.HackDoEvents(New HackDoEvents.DoEventsParams(Of Object)(Nothing, 0, 1)))
    End Function

End Class
