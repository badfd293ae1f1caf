''' <summary>
''' The security context of a controller's work: Identificador_WorkFlow names the workflow (a new one for each
''' controller), the text of a Guid.
''' </summary>
Public Class Seguranca_WorkFlow

    Public ReadOnly Property Identificador_WorkFlow As String = Guid.NewGuid().ToString("D")

End Class
