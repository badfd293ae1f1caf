''' <summary>
''' One entry of a fixed list offered in a combo: the code saved and the text shown.
''' </summary>
Public Class Item_Lista

    Public ReadOnly Property Codigo As Integer
    Public ReadOnly Property Descricao As String

    Public Sub New(Codigo As Integer, Descricao As String)
        Me.Codigo = Codigo
        Me.Descricao = Descricao
    End Sub

    ''' <summary>One entry per member of the enum: its number as code, its name (underscores as spaces) as text.</summary>
    Public Shared Function Do_Enum(Tipo As Type) As List(Of Item_Lista)
        Dim Lista As New List(Of Item_Lista)
        For Each Valor As [Enum] In [Enum].GetValues(Tipo)
            Lista.Add(New Item_Lista(Convert.ToInt32(Valor), Valor.ToString().Replace("_", " ")))
        Next
        Return Lista
    End Function

    ''' <summary>The text shown.</summary>
    Public Overrides Function ToString() As String
        Return Descricao
    End Function

End Class
