''' <summary>A numeric column that may stay fixed at the left of the grid while the others scroll.</summary>
Public Class ColunaNumeroDataGrid
    Inherits JaltaRioDataGridColuna_Numerica

    Private _IsFrozen As Boolean

    ''' <summary>Keeps the column fixed: the grid freezes every column up to the last one asking for it.</summary>
    Public Shadows Property IsFrozen As Boolean
        Get
            Return _IsFrozen
        End Get
        Set(value As Boolean)
            _IsFrozen = value
        End Set
    End Property

    Friend Overrides Sub Ao_Entrar_Na_Grade(Grade As DataGrid)
        MyBase.Ao_Entrar_Na_Grade(Grade)
        If _IsFrozen Then Grade.FrozenColumnCount = Math.Max(Grade.FrozenColumnCount, Grade.Columns.IndexOf(Me) + 1)
    End Sub

End Class
