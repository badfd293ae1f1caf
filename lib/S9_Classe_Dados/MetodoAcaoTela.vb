''' <summary>
''' Marks the method of a screen that carries out one of its actions (Apagar, Gravar ...).
''' </summary>
<AttributeUsage(AttributeTargets.Method, AllowMultiple:=False)>
Public Class MetodoAcaoTela
    Inherits Attribute

    Public Sub New(Acao As String)
        Me.Acao = Acao
    End Sub

    Public ReadOnly Property Acao As String

End Class
