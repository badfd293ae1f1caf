''' <summary>A folder of the messages screen, named as the copies of the messages store it.</summary>
Public Class Pasta_Mensagem
    Public Property Nome As String
End Class
