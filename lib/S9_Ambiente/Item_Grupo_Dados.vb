''' <summary>
''' One entry of a fixed list a combo names by its Grupo_Dados: the code saved, as the fiscal layout writes it
''' ("06"), and the text shown.
''' </summary>
Public Class Item_Grupo_Dados

    Public ReadOnly Property Codigo As String
    Public ReadOnly Property Descricao As String

    Public Sub New(Codigo As String, Descricao As String)
        Me.Codigo = Codigo
        Me.Descricao = Descricao
    End Sub

    ''' <summary>The text shown.</summary>
    Public Overrides Function ToString() As String
        Return Descricao
    End Function

End Class
