''' <summary>
''' Gives an enum member of this library the code stored for it (Codigo), the text shown for it
''' (Nome) and an optional extra value (Adicional); on an enum, the type of the codes its members without
''' one take from their numbers (Codigo). JaltaRio_Funcoes' Ex_Enumeradores reads any
''' attribute of this name; Friend so that `Enumerador(...)` stays unambiguous for the screens.
''' </summary>
<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Enum, AllowMultiple:=False)>
Friend Class EnumeradorAttribute
    Inherits Attribute

    Public Property Codigo As Object
    Public Property Nome As String
    Public Property Adicional As Object

    Public Sub New(Codigo As Object)
        Me.Codigo = Codigo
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
