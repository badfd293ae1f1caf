' Exports the advanced product search list on click. Exceptions go to Exibe_Erro, so the async Sub
' handler never lets them escape.
Imports System.Windows

Partial Public Class UC_ProdServ_Busca_Avancada_Opcoes
    Private Async Sub B_Exportar_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar_Lista.Click
        Try

            Await Tela_Pai.Controlador.Pesquisa_Exportar_Lista()
        Catch ex As Exception
            Exibe_Erro(ex)
        End Try
    End Sub

End Class
