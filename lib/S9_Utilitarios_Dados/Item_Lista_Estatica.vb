''' <summary>One choice of a fixed list (Detalhes_Lista_Estatica): the value kept (Ordem) and the text shown (Mostrar).</summary>
Public Class Item_Lista_Estatica

    Public Property Ordem As Integer
    Public Property Mostrar As String

    Public Sub New()
    End Sub

    Public Sub New(Ordem As Integer, Mostrar As String)
        Me.Ordem = Ordem
        Me.Mostrar = Mostrar
    End Sub

    Public Overrides Function ToString() As String
        Return Mostrar
    End Function

End Class
