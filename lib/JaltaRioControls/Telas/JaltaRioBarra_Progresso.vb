''' <summary>List of the tasks a screen is running (Tela_Raiz.Barra_Progresso), each a text with a busy bar.</summary>
Public Class JaltaRioBarra_Progresso
    Inherits ItemsControl

    Public Sub New()
        VerticalAlignment = VerticalAlignment.Top
        HorizontalAlignment = HorizontalAlignment.Right
        Margin = New Thickness(0, 4, 4, 0)
        IsHitTestVisible = False
    End Sub

    ''' <summary>Shows a new task with the given text and returns it.</summary>
    Public Function Criar_Item(Texto As String) As JaltaRioProgressoItem
        Dim Item As New JaltaRioProgressoItem(Me, Texto)
        Items.Add(Item)
        Return Item
    End Function

    ''' <summary>Removes a task when it ends.</summary>
    Public Sub Remover_Item(Item As JaltaRioProgressoItem)
        If Item IsNot Nothing AndAlso Items.Contains(Item) Then Items.Remove(Item)
    End Sub

End Class
