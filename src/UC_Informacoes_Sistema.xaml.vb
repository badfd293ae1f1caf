''' <summary>
''' Gives Border_Sistema keyboard focus each time the control raises Loaded.
''' </summary>
Public Class UC_Informacoes_Sistema

    Private Sub Tela_Loaded() Handles Me.Loaded
        Border_Sistema.Focus()
    End Sub

End Class
