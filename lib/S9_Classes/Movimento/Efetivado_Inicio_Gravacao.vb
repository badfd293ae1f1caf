Imports S9_Classe_Dados

''' <summary>
''' A movement's stock and finance flags as they stood when a screen's save started. The save itself may set them (an
''' operation that effects on saving): only a movement already effected when the save started is refused (Verificar),
''' and a save that fails puts the flags, and the items' stock marks, back as they were (Restaurar).
''' </summary>
Public Class Efetivado_Inicio_Gravacao

    Private ReadOnly _Estoque As Boolean
    Private ReadOnly _Financeiro As Boolean

    Public Sub New(Linha As Movimento)
        _Estoque = Linha.Efetivado_Estoque.GetValueOrDefault()
        _Financeiro = Linha.Efetivado_Financeiro
    End Sub

    ''' <summary>Throws when the movement was effected before this save (Entrada_Saida: "entrada" or "saída").</summary>
    Public Sub Verificar(Entrada_Saida As String)
        If _Estoque OrElse _Financeiro Then
            Throw New InvalidOperationException("Essa " & Entrada_Saida & " já está efetivada e não é possível alterá-la.")
        End If
    End Sub

    Public Sub Restaurar(Linha As Movimento, Itens As IEnumerable(Of Movimento_Item))
        If Not _Estoque AndAlso Linha.Efetivado_Estoque.GetValueOrDefault() Then Classe_Movimento.Marcar_Estoque_Efetivado(Linha, Itens, False)
        Linha.Efetivado_Financeiro = _Financeiro
    End Sub

End Class
