''' <summary>What a screen hands to DoEvents.HackDoEvents: the value it is about to look for, the code it searches
''' by (Procura_Codigo) and how long (Tempo, in ms) the interface is given to finish what it has queued.</summary>
Public Class HackDoEvents

    Public Class DoEventsParams(Of T)

        Public Property Valor As T
        Public Property Procura_Codigo As Object
        Public Property Tempo As Integer

        Public Sub New(Valor As T, Procura_Codigo As Object, Tempo As Integer)
            Me.Valor = Valor
            Me.Procura_Codigo = Procura_Codigo
            Me.Tempo = Tempo
        End Sub

    End Class

End Class
