''' <summary>
''' Calls run one after another, where each call decides when the next starts (it may wait for a
''' dialog first) by running Chamar_Proxima on its Chamadas_Assincronas_Args.
''' </summary>
Public Class Lista_Chamadas_Assincronas

    Private ReadOnly _Chamadas As New List(Of Action(Of Chamadas_Assincronas_Args))

    Public Sub Adicionar(Chamada As Action(Of Chamadas_Assincronas_Args))
        If Chamada IsNot Nothing Then _Chamadas.Add(Chamada)
    End Sub

    ''' <summary>
    ''' A call that takes no arguments: the next one starts as soon as it returns.
    ''' </summary>
    Public Sub Adicionar(Chamada As Action)
        If Chamada Is Nothing Then Exit Sub
        _Chamadas.Add(Sub(e)
                          Chamada()
                          e.Chamar_Proxima()
                      End Sub)
    End Sub

    ''' <summary>
    ''' Starts the first call.
    ''' </summary>
    Public Sub Executar()
        Executar_A_Partir(0)
    End Sub

    Friend Sub Executar_A_Partir(Indice As Integer)
        If Indice < 0 OrElse Indice >= _Chamadas.Count Then Exit Sub
        _Chamadas(Indice)(New Chamadas_Assincronas_Args(Me, Indice))
    End Sub

End Class
