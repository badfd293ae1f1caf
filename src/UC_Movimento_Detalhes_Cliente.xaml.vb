' Shows Limite_Credito_Vencido_Descricao in a medium modal "Atenção" dialog with one OK button
' whenever Borda_Limite_Credito_Vencido is clicked.
Imports S9_Funcoes
Imports System.Windows

Public Class UC_Movimento_Detalhes_Cliente

    ''' <summary>
    ''' Read only when the click happens, so the dialog shows whatever text the field holds then.
    ''' </summary>
    Public Limite_Credito_Vencido_Descricao As String = ""



    Private Sub Borda_Limite_Credito_Vencido_Click(sender As Object, e As RoutedEventArgs) Handles Borda_Limite_Credito_Vencido.Click

        Dialogo_Modal.Mostrar("Atenção", Limite_Credito_Vencido_Descricao, Borda_Limite_Credito_Vencido, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)

    End Sub


End Class
