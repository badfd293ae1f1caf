''' <summary>
''' Texts the screens bind to (x:Static): Nulo is what a field shows when its value is Nothing.
''' </summary>
Public Class S9_Texto

    Public Shared ReadOnly Property Nulo As String = ""

End Class
