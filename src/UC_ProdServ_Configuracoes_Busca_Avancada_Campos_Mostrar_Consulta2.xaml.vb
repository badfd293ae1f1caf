' Calls Mostrar on an Ajuda_Campos_Mostrar_Consulta2, anchored to B_Ajuda_Campos_Mostrar, on each
' mouse-up of that button.
Imports System.Windows.Input
Imports S9_Ambiente.Ambiente_Compartilhado

Class UC_ProdServ_Configuracoes_Busca_Avancada_Campos_Mostrar_Consulta2

    Private Sub B_Ajuda_Campos_Mostrar_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Campos_Mostrar.MouseUp
        ' No instance is kept, so every click builds and shows a fresh one, whatever earlier
        ' clicks created.
        Dim edl As New Ajuda_Campos_Mostrar_Consulta2
        edl.Mostrar(Me, B_Ajuda_Campos_Mostrar, Nothing)
    End Sub

End Class
