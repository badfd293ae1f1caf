' Calls Mostrar on an Ajuda_Campos_Mostrar, anchored to B_Ajuda_Campos_Mostrar, on that button's
' mouse-up, and keeps the last instance in edl.
Imports System.Windows.Input
Imports S9_Ambiente.Ambiente_Compartilhado

Class UC_ProdServ_Configuracoes_Busca_Avancada_Campos_Mostrar

    Private edl As Ajuda_Campos_Mostrar
    Private Sub B_Ajuda_Campos_Mostrar_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Campos_Mostrar.MouseUp
        ' A new instance replaces edl only when none exists yet or its Situacao equals 1;
        ' otherwise the click does nothing.
        If edl Is Nothing OrElse edl.Situacao = 1 Then
            edl = New Ajuda_Campos_Mostrar
            edl.Mostrar(Me, B_Ajuda_Campos_Mostrar, Nothing)
        End If
    End Sub

End Class
