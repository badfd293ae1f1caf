''' <summary>
''' The items of a combo filled from an enum (Ex_Enumeradores.Listar).
''' </summary>
Public Class Lista_Combo
    Inherits List(Of Enum_Combo)

    Public Sub New()
    End Sub

    Public Sub New(Itens As IEnumerable(Of Enum_Combo))
        MyBase.New(Itens)
    End Sub

End Class
