''' <summary>What running a screen's work through Modulo_Excecao gave: the error it raised, if any.</summary>
Public Class Resultado_Execucao

    Public Sub New(Excecao As Exception)
        Me.Excecao = Excecao
    End Sub

    Public ReadOnly Property Excecao As Exception

    Public ReadOnly Property Excecao_Capturada As Boolean
        Get
            Return Excecao IsNot Nothing
        End Get
    End Property

End Class
