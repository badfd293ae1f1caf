''' <summary>
''' A movement cannot be written because of its cash register (not open for the day ...): the screen offers to
''' open it.
''' </summary>
Public Class Exception_Financeiro_Caixa
    Inherits Exception

    Public Sub New(Mensagem As String)
        MyBase.New(Mensagem)
    End Sub

End Class
