Partial Public Class Animacoes
    ''' <summary>Called when a show/hide animation has finished.</summary>
    Public Delegate Sub Opacidade_CallBack()
End Class
