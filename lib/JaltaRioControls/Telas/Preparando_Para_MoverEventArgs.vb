''' <summary>Raised by the side search list before it moves to another item: Cancelar_Mover keeps the current one.</summary>
Public Class Preparando_Para_MoverEventArgs
    Inherits EventArgs

    Public Property Cancelar_Mover As Boolean = False
    Public Property Indice_Anterior As Integer = -1

    Public Sub New()
    End Sub

    Public Sub New(Indice_Anterior As Integer)
        Me.Indice_Anterior = Indice_Anterior
    End Sub

End Class
