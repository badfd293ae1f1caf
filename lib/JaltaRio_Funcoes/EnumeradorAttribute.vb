''' <summary>
''' Marks an enum member with the code stored for it (Codigo), the text shown for it (Nome) and an
''' optional extra value (Adicional). Ex_Enumeradores reads these.
''' </summary>
<AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
Public Class EnumeradorAttribute
    Inherits Attribute

    Public Property Codigo As Object
    Public Property Nome As String
    Public Property Adicional As Object

    Public Sub New()
    End Sub

    Public Sub New(Codigo As Object, Nome As String)
        Me.Codigo = Codigo
        Me.Nome = Nome
    End Sub

    Public Sub New(Codigo As Object, Nome As String, Adicional As Object)
        Me.Codigo = Codigo
        Me.Nome = Nome
        Me.Adicional = Adicional
    End Sub

End Class
