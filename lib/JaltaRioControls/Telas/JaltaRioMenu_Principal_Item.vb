Imports System.Collections.ObjectModel

''' <summary>
''' An item of the main menu (a module such as Escritório, or one of its entries). Miniaturas lists the screens
''' opened from it that are still open; choosing one brings that screen back.
''' </summary>
Public Class JaltaRioMenu_Principal_Item
    Inherits MenuItem

    Private ReadOnly _Miniaturas As New ObservableCollection(Of JaltaRioMiniatura)

    Public ReadOnly Property Miniaturas As ObservableCollection(Of JaltaRioMiniatura)
        Get
            Return _Miniaturas
        End Get
    End Property

    Friend Sub Adicionar_Miniatura(Tela As JaltaRioTela_Acoplavel)
        If _Miniaturas.Any(Function(m) m.Tela Is Tela) Then Return
        _Miniaturas.Add(New JaltaRioMiniatura(Tela))
    End Sub

    Friend Sub Remover_Miniatura(Tela As JaltaRioTela_Acoplavel)
        For Each Miniatura In _Miniaturas.Where(Function(m) m.Tela Is Tela).ToList()
            _Miniaturas.Remove(Miniatura)
        Next
    End Sub

End Class
